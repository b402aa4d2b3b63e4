' The program keeps its state in modules, as it runs one window at a time: so do the tests.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>What the tests share: one UI thread, a fresh copy of the sample company, answers to dialogs.</summary>
Public Module Pomocnicze

    Private Watek As Threading.Thread
    Private Kontrolka As Control

    ''' <summary>Runs a test's body on the one UI thread that every test uses, as the program runs on one.</summary>
    Public Sub Na_Watku_UI(ByVal Akcja As Action)
        If Watek Is Nothing Then
            Dim Gotowe As New Threading.ManualResetEvent(False)
            Watek = New Threading.Thread(Sub()
                                             Kontrolka = New Control
                                             Dim h = Kontrolka.Handle
                                             Gotowe.Set()
                                             Application.Run()
                                         End Sub)
            Watek.SetApartmentState(Threading.ApartmentState.STA)
            Watek.IsBackground = True
            Watek.Start()
            Gotowe.WaitOne()
        End If
        Dim Blad As Exception = Nothing
        Dim Nieoczekiwane As New List(Of String)
        Kontrolka.Invoke(Sub()
                             ' A dialog that no answer closes fails the test instead of stopping it.
                             Dim Straz As New Timer With {.Interval = 10000}
                             AddHandler Straz.Tick, Sub()
                                                        For Each f In Application.OpenForms.Cast(Of Form).Where(Function(o) o.Modal).ToList
                                                            Nieoczekiwane.Add(f.Text)
                                                            f.Close()
                                                        Next
                                                    End Sub
                             Straz.Start()
                             Try
                                 Akcja()
                             Catch ex As Exception
                                 Blad = ex
                             End Try
                             Straz.Dispose()
                         End Sub)
        If Blad IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Blad).Throw()
        Assert.Empty(Nieoczekiwane)
    End Sub

    ''' <summary>
    ''' A fresh start: a copy of the sample company in a new folder that the Optima stand-in reads, and an
    ''' empty status window. Returns the company file.
    ''' </summary>
    Public Function Nowa_Firma() As String
        Dim Folder = IO.Path.Combine(IO.Path.GetTempPath, "firmy_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(Folder)
        Dim Plik = IO.Path.Combine(Folder, "Firma_Demo.xml")
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Firmy", "Firma_Demo.xml"), Plik)
        Environment.SetEnvironmentVariable("OPTIMA_FIRMY", Folder)
        If Okno_Status IsNot Nothing Then Okno_Status.RichTextBox_Opis.Clear()
        Return Plik
    End Function

    ''' <summary>What the status window shows.</summary>
    Public Function Status() As String
        Return If(Okno_Status Is Nothing, "", Okno_Status.RichTextBox_Opis.Text)
    End Function

    ''' <summary>Answers the next window titled Tytul that shows while the test runs.</summary>
    Public Sub Odpowiedz(ByVal Tytul As String, ByVal Akcja As Action(Of Form))
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form).ToList
                                   If f.Text = Tytul AndAlso f.Visible Then
                                       t.Dispose()
                                       Akcja(f)
                                       Return
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

End Module

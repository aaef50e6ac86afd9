' Shared set-up for the tests: the forms run one at a time (they share Module2's fields), from the
' folder that holds the exe and the files it opens by name, as the README's start command does.
' Under dotnet test the executable is the test host, so the settings go to a file of the tests' own
' output folder, which each run starts from the settings file shipped with the program.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestSetup
    Sub New()
        Dim dossier As String = AppDomain.CurrentDomain.BaseDirectory
        Dim fichier As String = IO.Path.Combine(dossier, "tests.configalvatra.ini")
        IO.File.Copy(IO.Path.Combine(dossier, "quaderen.configalvatra.ini"), fichier, True)
        GetType(REGLAGES).Assembly.GetType("quaderen.Module2") _
            .GetField("fichier", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).SetValue(Nothing, fichier)
    End Sub

    Public Sub FromExeFolder()
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
    End Sub

    ' Releases a mouse button over a tile, as the mouse does: the tile raises its MouseUpEvent.
    Public Sub Relache(ByVal tuile As Control, ByVal bouton As MouseButtons)
        GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) _
            .Invoke(tuile, New Object() {New MouseEventArgs(bouton, 1, 0, 0, 0)})
    End Sub

    ' Lays ancre where Load lays a placed tile (disabled, above the stand), leaves tuile gauche, haut
    ' from it as a drag does, 3 px off so the snap shows, and releases the button (left unless
    ' given) on it. Returns the exercise windows the release opened.
    Public Function Deposer(ByVal tuile As Control, ByVal ancre As Control, ByVal gauche As Integer, ByVal haut As Integer,
                            Optional ByVal bouton As MouseButtons = MouseButtons.Left) As List(Of calculseul)
        ancre.Top = 100
        ancre.Left = 200
        ancre.Visible = True
        ancre.Enabled = False
        tuile.Enabled = True
        tuile.Visible = True
        tuile.Top = ancre.Top + haut + 3
        tuile.Left = ancre.Left + gauche - 3
        Dim avant = Application.OpenForms.OfType(Of calculseul)().ToList()
        Relache(tuile, bouton)
        Application.DoEvents()
        Return Application.OpenForms.OfType(Of calculseul)().Except(avant).ToList()
    End Function

    ' Runs action and closes each message box it opens (they are modal), giving their captions.
    Public Function AnswerMessageBoxes(ByVal action As Action) As List(Of String)
        Return Ferme(action, Function(form) form.GetType().Name.Contains("MessageBox")).Select(Function(form) form.Text).ToList()
    End Function

    ' Runs action and closes the dialog it shows (ShowDialog is modal), giving that form.
    Public Function CloseDialog(ByVal action As Action) As Form
        Return Ferme(action, Function(form) form.Modal And form.Visible).LastOrDefault()
    End Function

    ' Runs action and, from a timer, closes each open form that choisir picks, giving them.
    Private Function Ferme(ByVal action As Action, ByVal choisir As Func(Of Form, Boolean)) As List(Of Form)
        Dim fermees As New List(Of Form)
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If choisir(form) Then
                                            fermees.Add(form)
                                            form.Close()
                                        End If
                                    Next
                                End Sub
        closer.Start()
        Try
            action()
        Finally
            closer.Stop()
        End Try
        Return fermees
    End Function
End Module

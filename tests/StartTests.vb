Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices

Public Class StartTests
    <Fact>
    Public Sub StartMakesTheSignInWindowTheMainForm()
        Dim app As WindowsFormsApplicationBase = Global.zalmenia.My.MyProject.Application
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        ' OnCreateMainForm is protected, so it is invoked by reflection, and MainForm and
        ' ShutdownStyle are read the same way. The login form must be the start form, and the
        ' program ends only after all forms close.
        GetType(WindowsFormsApplicationBase).GetMethod("OnCreateMainForm", flags).Invoke(app, Nothing)
        Assert.IsType(Of login)(GetType(WindowsFormsApplicationBase).GetProperty("MainForm", flags).GetValue(app))
        Assert.Equal(ShutdownMode.AfterAllFormsClose, GetType(WindowsFormsApplicationBase).GetProperty("ShutdownStyle", flags).GetValue(app))
    End Sub
End Class

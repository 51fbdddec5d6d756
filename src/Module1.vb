Option Explicit On
Module Module1
    Public author As String = "BELMEVAN"
    Public version As String = "310"
    Public release As String = "03.2014-310"
    Public searchBookMode As Boolean = True

    Public authd As Boolean = False 'is the user authenticated?
    Public acctreg As Boolean = False 'is the user registered? (coming from the registration dialog)
    Public username As String = ""
    Public password As String = ""
    Public hash As String = ""

    Public significance_level As Double = 0.05 'significance level
    Public books(35) As String
    Public label_4 As String = ""
    Public current_book As String = ""
    Public current_items As String = ""

    Public cntrlDis As Boolean = False
    Public changeState As Boolean = False
    Public saveState As Boolean = False
    Public incompatible As Boolean = False

    'for saving current view as session
    Public XMLHeader As String = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbNewLine & vbTab & "<session>" & vbNewLine & vbTab & vbTab & "<item>"
    Public XMLMiddle As String = "</item>" & vbNewLine & vbTab & vbTab & "<book>"
    Public XMLFooter As String = "</book>" & vbNewLine & "</session>"
    'for saving current view as session

    'for saving current settings
    Public XMLHeader2 As String = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbNewLine & vbTab & "<display>" & vbNewLine & vbTab & vbTab & "<skin>"
    Public XMLMiddle2 As String = "</skin>" & vbNewLine
    Public XMLFooter2 As String = "</display>"
    'for saving current settings

    Public loginXMLFile As String = Application.UserAppDataPath + "\" + "login.xml"

    Public sessionFolder As String = Application.UserAppDataPath + "\" + "sessions"

    'parallel view variables
    Public oldIndex As Integer = -1
    Public old_items(1) As String
    'parallel view variables
End Module

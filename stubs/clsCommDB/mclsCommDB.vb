' Stand-in for mclsCommDB of the maker's shared library clsCommDB: the settings of
' clsCommDB.xml beside the program, the system date and time, the monitor sequence number
' and the log file, as far as ClsJYTZM uses them.
Imports System.IO

Public Class mclsCommDB
    Private Shared mintLastSEQ As Integer

    Public Xml初期設定 As New ClsXml初期設定()
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mintUritzSEQ_888 As Integer
    Public mstrLogFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "clsCommDB.log")

    '処理日付(yyyyMMdd)と時刻(HHmmss)の取得
    Public Sub pfcGetSysdate()
        Dim dtmNow = Now
        mintSYSDATE = CInt(dtmNow.ToString("yyyyMMdd"))
        mintSYSDATE_Time = CInt(dtmNow.ToString("HHmmss"))
    End Sub

    'モニター通番の採番
    Public Sub pfcGetUritzSEQ_888()
        mintUritzSEQ_888 = Threading.Interlocked.Increment(mintLastSEQ)
    End Sub

    Public Sub psbログ出力(ByVal strMsg As String)
        File.AppendAllText(mstrLogFile, Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & strMsg & Environment.NewLine)
    End Sub

    Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal objEx As Exception)
        psbログ出力("ERR " & strPGMID & " " & strSQL & If(objEx Is Nothing, "", " " & objEx.Message))
    End Sub
End Class

'clsCommDB.xml の設定
Public Class ClsXml初期設定
    Public XmlMATE As Integer
    Public Xml会社 As Integer

    Public Sub New()
        Dim xmlSettings As New Xml.XmlDocument()
        xmlSettings.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "clsCommDB.xml"))
        XmlMATE = CInt(xmlSettings.DocumentElement("XmlMATE").InnerText)
        Xml会社 = CInt(xmlSettings.DocumentElement("Xml会社").InnerText)
    End Sub
End Class

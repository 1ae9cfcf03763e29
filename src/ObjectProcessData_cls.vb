' Holds the record of one process run as XML-serializable properties: state, SQL edit text,
' command line, result code and its binary form, message, warning flag, link, computer, program
' and object versions, and start and end times. Result_Obj sits beside them but is excluded from
' XML. The constructor runs ResetToDefaultValues, which creates the result object if needed and
' puts every property back to empty text, zero, False or a fixed date. ToString gives a bracketed
' one-line summary.
Imports NLog
Imports System.Xml.Serialization


Public Class ObjectProcessData_cls
    <XmlIgnore()> Public Property Result_Obj As VALSALOR.Tools.JF_Return_cls = Nothing

    <XmlIgnore()> Private Shared Debug_NLog As Logger = LogManager.GetCurrentClassLogger()

    Sub New()
        ResetToDefaultValues()
    End Sub
    Sub ResetToDefaultValues()
        ' The result object is only created when missing, so a repeated reset reuses the same
        ' instance and just resets it; ResultBol is then forced to False after that object's own
        ' reset.
        If Result_Obj Is Nothing Then
            Result_Obj = New VALSALOR.Tools.JF_Return_cls
        End If
        Result_Obj.ResetToDefaultValues()
        Result_Obj.ResultBol = False
        ProcessState = ""
        ProcessStateExtendetEdit_SQL = ""
        ProcessCMDLine = ""
        ProcessResultCode = ""
        ProcessResultCodeBinary = 0
        ProcessResultMsg = ""
        ProcessResultHasWarning = False
        ProcessResultLink = ""
        ProcessOnComputer = ""
        ProcessPrgUsedVer = ""
        ProcessObjectSaveVersion = ""
        ' Start and end get the same fixed date, so a freshly reset record shows zero elapsed
        ' time.
        ProcessTimeStart = #1/1/1900#
        ProcessTimeEnd = #1/1/1900#
    End Sub

    '------------------  serialisierte Werte  -------------------
    Public Property ProcessState As String
    Public Property ProcessStateExtendetEdit_SQL As String
    Public Property ProcessTimeStart As DateTime
    Public Property ProcessTimeEnd As DateTime
    Public Property ProcessCMDLine As String
    Public Property ProcessResultCode As String
    Public Property ProcessResultCodeBinary As Long
    Public Property ProcessResultMsg As String
    Public Property ProcessResultLink As String
    Public Property ProcessResultHasWarning As Boolean
    Public Property ProcessOnComputer As String
    Public Property ProcessPrgUsedVer As String
    Public Property ProcessObjectSaveVersion As String

    Public Overrides Function ToString() As String
        ' Only state, result code, warning flag, message, link and the two versions appear;
        ' command line, computer, binary code and times are left out.
        Const PropFmtStr = "[P.Stat:{0}][P.ResCode:{1}][P.WRN:{2}][P.Msg:{3}][P.Lnk:{4}][P.PrgUSEDv:{5}][P.Object.SAVEv:{6}]"
        Return String.Format(PropFmtStr, ProcessState, ProcessResultCode, ProcessResultHasWarning, ProcessResultMsg, ProcessResultLink, ProcessPrgUsedVer, ProcessObjectSaveVersion)
    End Function

End Class

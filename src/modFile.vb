' Produces firmware image text as an array of lines. ReadFile reads it from a file path, and
' ReadResource takes it from an embedded resource chosen by device type.
Option Strict Off
Option Explicit On
Module modFile

    '==============================================================================
    '   Function Name   : ReadFile
    '==============================================================================
    Public Function ReadFile(ByVal type As Integer, ByVal strFilePath As String, ByRef pStrFile() As String) As Boolean
        On Error GoTo exitP

        pStrFile = System.IO.File.ReadAllLines(strFilePath)

        Return True

exitP:
        Return (False)
    End Function

    Public Function ReadResource(ByVal type As Integer, ByRef pStrResource() As String)
        Dim lineCou As Long
        Dim srcFile As String = ""
        Dim ret As Boolean = False

        On Error GoTo exitP

        ' An unknown type returns False and leaves pStrResource unchanged.
        Select Case (type)
            Case modDefine.TYPE_MAIN_CPU
                srcFile = My.Resources.Resource1.PB_01_CPU_0_APL_150624A
                ret = True
            Case modDefine.TYPE_FPGA
                srcFile = My.Resources.Resource1.PB_01_FPGA_141120B
                ret = True
            Case modDefine.TYPE_SUB_CPU
                srcFile = My.Resources.Resource1.PB_01_CPU_123_APL150624A
                ret = True
            Case Else
                ret = False
        End Select

        If (ret = True) Then
            My.Application.DoEvents()
            ' Line breaks are normalized to LF before splitting, and the last element is always
            ' dropped, so the text is expected to end with a line break. For example, "A" LF "B"
            ' LF splits into three elements and the first two are kept.
            srcFile = srcFile.Replace(vbCrLf, vbLf)
            pStrResource = Split(srcFile, vbLf)
            My.Application.DoEvents()
            lineCou = UBound(pStrResource)
            My.Application.DoEvents()
            ReDim Preserve pStrResource(lineCou - 1)
            My.Application.DoEvents()
        End If

        ReadResource = ret

        Exit Function
exitP:
        Return False
    End Function
End Module

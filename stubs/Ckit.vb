' Stand-in for the maker's licence kit module, which talks to a licence server that cannot be
' reached here: every licence check refuses, and the licence menu items say so.

Public Module Ckit
    Public swApplication As SolidWorks.Interop.sldworks.SldWorks
    Public g_AddinMenuSW As Integer

    Private Const NO_SERVER As String = "ライセンスサーバーに接続できません。"

    Public Function LicCheck(ByVal atLoad As Boolean) As Boolean
        Return False
    End Function

    Public Sub Lkcheck()
        MsgBox(NO_SERVER, MsgBoxStyle.Exclamation, "ＣＡＤ便利ツール")
    End Sub

    Public Sub Henkyaku()
        MsgBox(NO_SERVER, MsgBoxStyle.Exclamation, "ＣＡＤ便利ツール")
    End Sub
End Module

Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Data
Imports System.Data.SqlClient

Imports ToolsFun

Imports DB.LSBAct

''' <summary>
''' Lets the signed-in user change their own password after the old one is checked.
''' </summary>
Public Class FrmModifyUser
    Inherits System.Web.UI.Page

#Region " Web Form 設計工具產生的程式碼 "

    '這個呼叫為 Web Form 設計工具所必須的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '此為設計工具所需的程式碼。
        '請勿使用程式碼編輯器來移動它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load
        DB.LSBAct.DAT.BasicData.CheckSession(Me, Session("default_UserName"), "1")
        ' Runs on every request, postbacks included, and Load fires before the button's click
        ' handler, so the account that gets checked and updated is always the one in the session,
        ' never a posted value.
        TBUserName.Text = Session("Default_UserAccount")


    End Sub

    Private Sub btn_submit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btn_submit.Click

        ' Both boxes are trimmed before comparing, so "abc " and "abc" count as equal. Matching is
        ' checked first, and then the password is checked for being blank, so a password made only
        ' of spaces is rejected.
        If Trim(TBNewPassWord.Text) <> Trim(TBNewPassWordConfirm.Text) Then
            WebMsgFun.Show("密碼不一致，請重新輸入。")
        Else
            If Trim(TBNewPassWord.Text) = "" Then
                WebMsgFun.Show("密碼不得為空白。")
            Else


                ' The old password is verified by asking CheckLogin for rows; at least one row
                ' means the account and old password matched.
                Dim tmpDataTable As DataTable = DB.SystemData.DAT.SysDataDT.CheckLogin(Trim(TBUserName.Text), Trim(TBOldPassWord.Text), 0, True)
                If tmpDataTable.Rows.Count > 0 Then


                    '密碼變更
                    Dim cmdQuery As New SqlCommand


                    With cmdQuery
                        ' The update is keyed on usrAlias, so it changes every row that has that
                        ' alias.
                        .CommandText = "Update sysBaseUser set usrPwd =@parPass where usrAlias =@parUserID "
                        ' Stores the HashPassword result of the same trimmed text that passed the
                        ' checks above.
                        .Parameters.Add("@parPass", DB.SystemData.DAT.SysDataDT.HashPassword(Trim(TBNewPassWord.Text)))
                        .Parameters.Add("@parUserID", Trim(TBUserName.Text))


                        Try

                            cmdQuery.Connection = MsDbFun.NewConn(Nothing, Nothing)
                            cmdQuery.Connection.Open()
                            cmdQuery.ExecuteNonQuery()
                            WebMsgFun.Show("密碼更新完畢。")

                        Catch ex As Exception
                            WebMsgFun.Show(ex.Message)
                        Finally
                            ' Runs on success and on failure, so the parameters are cleared and
                            ' the connection is closed either way.
                            cmdQuery.Parameters.Clear()
                            cmdQuery.Connection.Close()
                        End Try

                    End With


                Else
                    WebMsgFun.Show("舊密碼錯誤！")

                End If

            End If


        End If


    End Sub


End Class

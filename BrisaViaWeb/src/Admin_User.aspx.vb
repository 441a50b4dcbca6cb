' Admin edit page for one member record, chosen by the ID query value. On the first request it
' fills the form from the stored row. On postback it checks the submitted fields against that row,
' reconciles the avatar upload and saves through Member.AdminEdit. Page_Load fetches Dr on every
' request, so Edit can compare new values with stored ones. Each failed check writes a script
' alert that goes back one page and ends the response.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Data
Imports BrisaVia.BLL
Imports BrisaVia.DbHelpers

Partial Class Admin_User
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' ThisID and Dr are shared by Page_Load and Edit, and Edit reads stored values from Dr, so Dr
    ''' must be loaded before Edit runs.
    ''' </summary>
    Dim ThisID As Integer, Dr As DataRow
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("2")
        ' Val turns a missing or non-numeric ID into 0.
        ThisID = Val(Request.QueryString("ID"))
        Dr = Member.GetData("*", ThisID)
        If Dr Is Nothing Then
            Response.Write("参数错误")
            Response.End()
        End If
        If Not IsPostBack Then
            U_Name.Text = Dr("U_Name").ToString
            U_RealName.Text = Dr("U_RealName").ToString
            U_Sex.SelectedValue = Dr("U_Sex").ToString
            U_Phone.Text = Dr("U_Phone").ToString
            U_Mobile.Text = Dr("U_Mobile").ToString
            U_Email.Text = Dr("U_Email").ToString
            U_Address.Text = Dr("U_Address").ToString
            U_Zip.Text = Dr("U_Zip").ToString
            U_Working.SelectedValue = Dr("U_Working").ToString
            U_EDU.SelectedValue = Dr("U_EDU").ToString
            U_ShouRu.SelectedValue = Dr("U_ShouRu").ToString
            U_Marry.SelectedValue = Dr("U_Marry").ToString
            U_Face.Value = Dr("U_Face").ToString
            U_CardId.Text = Dr("U_CardId").ToString
            ' A fresh token is issued on each first load; Edit only touches avatar files when this
            ' token comes back non-empty, and uses it to match upload rows.
            U_RanNum.Value = GetRanNum()

            Dim Obj As System.Web.UI.WebControls.ListItem
            For Each Obj In U_YuanYin.Items
                ' Wrapping both sides in commas makes this a whole-entry match: stored "a,bc"
                ' becomes ",a,bc,", which contains ",bc," but not ",b,".
                If InStr("," & Dr("U_YuanYin").ToString & ",", "," & Obj.Text & ",") > 0 Then
                    Obj.Selected = True
                End If
            Next
            For Each Obj In U_TuJing.Items
                If InStr("," & Dr("U_TuJing").ToString & ",", "," & Obj.Text & ",") > 0 Then
                    Obj.Selected = True
                End If
            Next

            ' A stored 0 leaves the box unchecked; any other value checks it.
            U_Mark.Checked = IIf(Dr("U_Mark") = 0, False, True)
            Dr = Nothing
        Else
            Edit()
        End If
    End Sub

    Protected Sub Edit()
        Dim oUPass As String, strValue As String, strUYuanYin As String, strUTuJing As String
        oUPass = FilterStr(U_Pass.Text)
        ' An empty password is allowed and passed on unchanged; only lengths 1 to 5 are rejected.
        If oUPass.Length > 0 And oUPass.Length < 6 Then
            Dr = Nothing
            Response.Write("<script>alert('密码最少为6位!');history.go(-1);</script>")
            Response.End()
        End If

        strValue = FilterStr(U_Mobile.Text)
        ' An unchanged mobile number skips the format and uniqueness checks, so the member's own
        ' number is not reported as taken.
        If strValue <> "" AndAlso strValue <> Dr("U_Mobile").ToString Then
            If Not ReTest(strValue, "mobile") Then
                Dr = Nothing
                Response.Write("<script>alert('手机号码不合法!');history.go(-1);</script>")
                Response.End()
            ElseIf Member.MobileIsRepeat(strValue) Then
                Dr = Nothing
                Response.Write("<script>alert('手机号码已被占用!');history.go(-1);</script>")
                Response.End()
            End If
        End If
        strValue = FilterStr(U_Email.Text)
        If strValue <> "" AndAlso strValue <> Dr("U_Email").ToString Then
            If Not ReTest(strValue, "email") Then
                Dr = Nothing
                Response.Write("<script>alert('Email不合法!');history.go(-1);</script>")
                Response.End()
            ElseIf Member.EmailIsRepeat(strValue) Then
                Dr = Nothing
                Response.Write("<script>alert('Email已被占用!');history.go(-1);</script>")
                Response.End()
            End If
        End If

        strValue = FilterStr(U_Phone.Text)
        ' The phone number gets a format check only when it has changed, and no uniqueness check.
        If strValue <> "" AndAlso strValue <> Dr("U_Phone").ToString AndAlso Not ReTest(strValue, "tel") Then
            Dr = Nothing
            Response.Write("<script>alert('电话号码不合法!');history.go(-1);</script>")
            Response.End()
        End If

        strValue = FilterStr(U_Zip.Text)
        ' The postcode is format-checked even when it is unchanged.
        If strValue <> "" AndAlso Not ReTest(strValue, "zipcode") Then
            Dr = Nothing
            Response.Write("<script>alert('邮政编码不合法!');history.go(-1);</script>")
            Response.End()
        End If

        strValue = FilterStr(U_CardId.Text)
        If strValue <> "" AndAlso strValue <> Dr("U_CardId").ToString AndAlso Not CheckIDCard(strValue) Then
            Dr = Nothing
            Response.Write("<script>alert('身份证号不合法!');history.go(-1);</script>")
            Response.End()
        End If

        strValue = FilterStr(U_Face.Value)
        ' Avatar work runs only when a token was posted and the submitted file name differs from
        ' the stored one; the old file under UpFolder is deleted first.
        If FilterStr(U_RanNum.Value) <> "" AndAlso Dr("U_Face").ToString <> strValue Then
            If Dr("U_Face").ToString <> "" AndAlso IO.File.Exists(Server.MapPath(UpFolder & Dr("U_Face").ToString)) Then
                IO.File.Delete(Server.MapPath(UpFolder & Dr("U_Face").ToString))
            End If
            If strValue <> "" Then
                ' The new name is kept only if an UpFile row with F_Dy=0 matches this token and
                ' name, and that row is then removed. Otherwise U_Face is cleared, so an empty
                ' avatar is saved even though the old file is already gone.
                If Val(DbHelper.ExecuteScalar(CommandType.Text, "Select F_ID From [" & TablePrefix & "UpFile] Where F_Dy=0 And F_RanNum='" & FilterStr(U_RanNum.Value).Replace("'", "''") & "' And F_Name='" & strValue.Replace("'", "''") & "'").ToString) > 0 Then
                    DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "UpFile] Where F_Dy=0 And F_RanNum='" & FilterStr(U_RanNum.Value).Replace("'", "''") & "' And F_Name='" & strValue.Replace("'", "''") & "'")
                Else
                    U_Face.Value = ""
                End If
            End If
        End If


        strUYuanYin = ""
        Dim Obj As System.Web.UI.WebControls.ListItem
        For Each Obj In U_YuanYin.Items
            If Obj.Selected Then
                strUYuanYin = strUYuanYin & "," & FilterStr(Obj.Value)
            End If
        Next
        ' Mid(..., 2) drops the leading comma: selecting x and y builds ",x,y", which becomes
        ' "x,y".
        If strUYuanYin.Length > 0 Then strUYuanYin = Mid(strUYuanYin, 2)

        strUTuJing = ""
        For Each Obj In U_TuJing.Items
            If Obj.Selected Then
                strUTuJing = strUTuJing & "," & FilterStr(Obj.Value)
            End If
        Next
        If strUTuJing.Length > 0 Then strUTuJing = Mid(strUTuJing, 2)

        strValue = Dr("U_Pass")
        ' The checkbox is sent as 1 or 0, and the joined lists go unfiltered because each item was
        ' already filtered.
        Member.AdminEdit(ThisID, oUPass, FilterStr(U_RealName.Text), FilterStr(U_Sex.Text), FilterStr(U_Phone.Text), FilterStr(U_Mobile.Text), FilterStr(U_Email.Text), FilterStr(U_Address.Text), FilterStr(U_Zip.Text), FilterStr(U_Working.SelectedValue), FilterStr(U_EDU.SelectedValue), FilterStr(U_ShouRu.SelectedValue), FilterStr(U_Marry.SelectedValue), strUYuanYin, strUTuJing, IIf(U_Mark.Checked, 1, 0), FilterStr(U_Face.Value), FilterStr(U_CardId.Text))
        Dr = Nothing
        Response.Write("<script>location='Admin_UserList.aspx';</script>")
        Response.End()
    End Sub
End Class

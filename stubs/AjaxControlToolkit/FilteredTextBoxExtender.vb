' A small replacement for the toolkit's FilteredTextBoxExtender, which NuGet doesn't serve here.
' Only the members the application calls: TargetControlID and ValidChars. It lets the target text
' box take digits and the ValidChars alone, through a small script for the target's ClientID.
Imports System.Web
Imports System.Web.UI

''' <summary>Restricts the target text box to digits plus ValidChars in the browser.</summary>
Public Class FilteredTextBoxExtender
    Inherits Control

    ''' <summary>The ID of the text box to restrict, in the same naming container.</summary>
    Public Property TargetControlID As String
        Get
            Return Convert.ToString(ViewState("TargetControlID"))
        End Get
        Set(ByVal value As String)
            ViewState("TargetControlID") = value
        End Set
    End Property

    ''' <summary>The characters allowed besides the digits.</summary>
    Public Property ValidChars As String
        Get
            Return Convert.ToString(ViewState("ValidChars"))
        End Get
        Set(ByVal value As String)
            ViewState("ValidChars") = value
        End Set
    End Property

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)
        Dim l_ctl As Control = NamingContainer.FindControl(TargetControlID)
        If l_ctl Is Nothing OrElse Not l_ctl.Visible Then Return
        Dim l_str_script As String = "(function(){var t=document.getElementById('" & l_ctl.ClientID & "');if(!t)return;" &
            "var v='0123456789" & HttpUtility.JavaScriptStringEncode(ValidChars) & "';" &
            "t.addEventListener('keypress',function(e){if(e.ctrlKey||e.metaKey||e.altKey)return;var c=e.key;if(!c||c.length!==1)return;if(v.indexOf(c)<0)e.preventDefault();});" &
            "t.addEventListener('input',function(){var x=t.value,s='';for(var i=0;i<x.length;i++){if(v.indexOf(x.charAt(i))>=0)s+=x.charAt(i);}if(s!==x)t.value=s;});})();"
        ScriptManager.RegisterStartupScript(Me, GetType(FilteredTextBoxExtender), ClientID, l_str_script, True)
    End Sub

End Class

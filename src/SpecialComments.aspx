<%@ Page Trace="false" Language="VB" AutoEventWireup="false" CodeBehind="SpecialComments.aspx.vb" Inherits="EMR_SpecialComments" %>
<%@ Import Namespace="System.Web" %>

<!DOCTYPE html>
<html>
<head>
    <title></title>
    <script src="Scripts/jquery-1.10.2.min.js"></script>
    <script src="Scripts/Common.js"></script>
    <style type="text/css">
       .Window 
    {
        width:100%;
        margin-left: 10px;
    }
    </style>
</head>
<body>

<div class="Window">
<div id="MDIChildDiv-MainContent" style="text-align:center;margin-right:100px;margin-left:30px">

<script type="text/javascript">
    $(document).ready(function () {
        $('#btSave').unbind('keyup');
        $('#btSave').bind("keyup", function (e) {
            if (e.altKey == true && e.keyCode == 83) {
                __doPostBack('<%=btSave.ClientID %>', '');
                return true;
            }
        });

    });   //End of $ ---------------------------------------------------------------------

    function pageLoad(sender, args) {
        if ('<%=HttpUtility.JavaScriptStringEncode(Request("SinglePage"))%>' != 'Y') {
            try {
                parent.MediPage.SetProgressTitle('Consultation', null, '<%=HttpUtility.JavaScriptStringEncode(Request("Popup"))%>');
            } catch (ex) { }
        }
    };

</script>
</div>
</div>
<form id="form1" runat="server">
     <asp:ScriptManager ID="ScriptManager1" runat="server"></asp:ScriptManager>
      <asp:UpdatePanel ID="UpdPanel" runat="server">
            <ContentTemplate>

    <p>

     <div  style="width:100%;text-align:center;">
        <div id="divAutoSave" style="text-align: left;"><span style="position: absolute;"><p>
       <textarea ID="txtComp" runat="server" rows="15" maxlength="3995" style="width:98%;resize:none;margin-left:10px;height:70vh;" class="Dictionary EnableTemplate Mandatory" data-templtype="SPECIALCOMMENTS"></textarea>
</span></p>
  
</div>
</div>
     <div id="divFooterTools" class="LGBorder LGShadow" style="position: fixed; bottom: -4px; background-color: #f1f1f1; width: 100%; height: 48px; padding: 10px; text-align: right; box-sizing: border-box;">
<input type="hidden" ID="hdnChanged" runat="server" />    
      <asp:Button ID="btSave" runat="server" CssClass="NewButton" Text="Save & Continue [Alt+S]" style="height:30px;width:150px;margin-right: 29px"/>    
</div>
 </ContentTemplate>
           <Triggers>
                <asp:AsyncPostBackTrigger ControlID="btSave" EventName="Click"  />
            </Triggers>
        </asp:UpdatePanel>
</form>
</body>
</html>

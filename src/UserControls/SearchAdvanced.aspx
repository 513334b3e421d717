<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="SearchAdvanced.aspx.vb" EnableSessionState="True" Inherits="Details" Theme="bank_theme1" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">

<html xmlns="http://www.w3.org/1999/xhtml" >
<head id="Head1" runat="server"><title>Advanced Search</title><meta http-equiv="pragma" content="no-cache">

    <link type="text/css" rel="stylesheet" href="../regbank.css" />
    <script type="text/javascript">
        // Search ends the dialog with OK: an opener that shows it modally reads returnValue.
        function CloseFormOK() { window.returnValue = true; window.close(); }
    </script>
 
</head>
<body>
    <form id="form1" runat="server">
        <asp:ValidationSummary
            ID="ValidationSummary1"
            DisplayMode="List"
            Font-Names="Tahoma"
            Font-Size="XSmall"
            runat="server" />
        <br />
        <asp:LinkButton
            ID="uxNewCondition"
            Font-Names="Tahoma"
            Font-Size="XSmall"
            runat="server">Add new condition...</asp:LinkButton>&nbsp;
        <asp:Table
            ID="Table1"
            runat="server">
        </asp:Table>
        <asp:Button
            ID="uxSearch"
            Text="Search"
            Width="100"
            runat="server" />&nbsp;
        <asp:Button
            ID="uxNewSearch"
            Text="New Search"
            Width="100"
            CausesValidation="False"
            UseSubmitBehavior="False"
            runat="server" />
        <br />
        <asp:PlaceHolder
            ID="uxValidationPlaceHolder"
            runat="server"></asp:PlaceHolder>
    </form>
</body>
</html>

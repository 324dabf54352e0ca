<%@ Page Inherits="EMR_DocSurgeryFav" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head>
  <title>Surgery Favourites</title>
  <script>
    function ShowError(title, message) { alert(title + ': ' + message); }
    function ShowSuccess() { alert('Saved'); }
  </script>
</head>
<body>
<form id="DocSurgeryFavForm" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <h3 id="lblTitle" runat="server">Surgery Favourites</h3>
  <input type="hidden" id="hidHeight" runat="server" />
  <asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
    Doctor <input type="text" id="txtDoctor" runat="server" />
    <input type="hidden" id="hidDoctor" runat="server" />
    Surgery <input type="text" id="txtSurgery" runat="server" />
    <input type="hidden" id="hidSurgeryCode" runat="server" />
    <input type="submit" id="btnSearch" runat="server" value="Search" />
    <input type="button" id="btnViewFavourites" runat="server" value="View Favourites" />
    <input type="hidden" id="hidFav" runat="server" />
    <asp:GridView ID="grdSurgery" runat="server" AllowPaging="true" AutoGenerateColumns="false">
      <Columns>
        <asp:TemplateField><ItemTemplate>
          <input type="checkbox" id="chkMark" runat="server" checked='<%# Eval("favourite") %>' />
          <input type="hidden" id="hidSurgeryCode" runat="server" value='<%# Eval("srcode") %>' />
        </ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="srname" HeaderText="Surgery" />
      </Columns>
    </asp:GridView>
    <span id="SpFavMsg" runat="server"></span>
    <span id="SpSaveFavMsg" runat="server"></span>
    <button id="btSave" runat="server">Save</button>
    <button id="btnCancel" runat="server">Cancel</button>
    <button id="btnClose" runat="server" type="button" onclick="window.close();">Close</button>
  </ContentTemplate></asp:UpdatePanel>
  <asp:UpdateProgress ID="updateProgress1" runat="server"><ProgressTemplate>Loading...</ProgressTemplate></asp:UpdateProgress>
</form>
<script>document.getElementById('hidHeight').value = Math.floor((window.innerHeight - 150) / 25);</script>
</body>
</html>

<%@ Page Language="C#" Inherits="VelveRex.systemlabels_list" %>
<html>
<head><title>System Labels</title></head>
<body>
<form id="Form1" runat="server">
<asp:DataGrid ID="dgSystemLabels" runat="server" AutoGenerateColumns="false" DataKeyField="LabelID"
 OnEditCommand="DoItemEdit" OnCancelCommand="DoItemCancel" OnUpdateCommand="DoItemUpdate">
<Columns>
<asp:BoundColumn DataField="SystemLabel" HeaderText="System Label" ReadOnly="true" />
<asp:BoundColumn DataField="DefaultLabel" HeaderText="Default" ReadOnly="true" />
<asp:TemplateColumn HeaderText="Custom Label">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "CustomLabel") %></ItemTemplate>
<EditItemTemplate><asp:TextBox ID="txtCustomLabel" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "CustomLabel") %>' /></EditItemTemplate>
</asp:TemplateColumn>
<asp:EditCommandColumn ButtonType="PushButton" EditText="Edit" UpdateText="Update" CancelText="Cancel" />
</Columns>
</asp:DataGrid>
</form>
</body>
</html>

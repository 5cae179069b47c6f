<%@ Page Language="C#" Inherits="VelveRex.TableEditRecordList" %>
<html>
<head><title>Lookup Table Values</title></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnSysTableID" runat="server" />
<input type="text" id="txtNewListItem" runat="server" />
<asp:Button ID="btnAdd" runat="server" Text="Add" />
<asp:DataGrid ID="dgTableRecords" runat="server" AutoGenerateColumns="false" DataKeyField="RecordID"
 OnEditCommand="DoItemEdit" OnCancelCommand="DoItemCancel" OnUpdateCommand="DoItemUpdate" OnDeleteCommand="DoItemDelete">
<Columns>
<asp:BoundColumn DataField="RecordID" HeaderText="ID" ReadOnly="true" />
<asp:TemplateColumn HeaderText="Value">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "RecordValue") %></ItemTemplate>
<EditItemTemplate><asp:TextBox ID="txtListItem" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "RecordValue") %>' /></EditItemTemplate>
</asp:TemplateColumn>
<asp:EditCommandColumn ButtonType="PushButton" EditText="Edit" UpdateText="Update" CancelText="Cancel" />
<asp:ButtonColumn ButtonType="PushButton" CommandName="Delete" Text="Delete" />
</Columns>
</asp:DataGrid>
</form>
</body>
</html>

<%@ Control Language="C#" Inherits="VelveRex.TimeBoxes" %>
<asp:TextBox ID="txtHH" runat="server" Columns="2" MaxLength="2" />:<asp:TextBox ID="txtMM" runat="server" Columns="2" MaxLength="2" />
<asp:DropDownList ID="dropAP" runat="server"><asp:ListItem Value="AM">AM</asp:ListItem><asp:ListItem Value="PM">PM</asp:ListItem></asp:DropDownList>
<asp:RequiredFieldValidator ID="rfvHH" runat="server" ControlToValidate="txtHH" ErrorMessage="Hours required" Display="Dynamic" />
<asp:RangeValidator ID="rvalHours" runat="server" ControlToValidate="txtHH" Type="Integer" MinimumValue="1" MaximumValue="12" ErrorMessage="Hours 1-12" Display="Dynamic" />
<asp:RequiredFieldValidator ID="rfvMM" runat="server" ControlToValidate="txtMM" ErrorMessage="Minutes required" Display="Dynamic" />
<asp:RangeValidator ID="rvalMinutes" runat="server" ControlToValidate="txtMM" Type="Integer" MinimumValue="0" MaximumValue="59" ErrorMessage="Minutes 0-59" Display="Dynamic" />
<asp:TextBox ID="TextBox1" runat="server" Visible="false" /><asp:ImageButton ID="ImageButton1" runat="server" Visible="false" />

<%@ Page AutoEventWireup="false" Inherits="Questions_Question_Option" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Question options</title>
    <script type="text/javascript">
        // Marks the row that was clicked.
        function SelectRow(row, index) {
            var rows = row.parentNode.rows;
            for (var i = 0; i < rows.length; i++) rows[i].style.backgroundColor = "";
            row.style.backgroundColor = "#ffe9a8";
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <input type="hidden" id="hdOptionID" runat="server" />
                <h3><asp:Label ID="lbQuestionHeader" runat="server" Text="Question: " /><asp:Label ID="lbQDDName" runat="server" /></h3>
                <p>
                    Option: <asp:TextBox ID="txtOptionName" runat="server" />
                    <asp:Button ID="btAddOption" runat="server" Text="Add" />
                    <asp:Button ID="btUpdateOption" runat="server" Text="Save" Visible="false" />
                    <asp:Button ID="btCancel" runat="server" Text="Cancel" Visible="false" CausesValidation="false" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtOptionName" ErrorMessage="Type an option name." />
                </p>
                <asp:GridView ID="Result" runat="server" AutoGenerateColumns="false" DataKeyNames="OptionID">
                    <Columns>
                        <asp:TemplateField>
                            <ItemTemplate>
                                <asp:LinkButton ID="lnkEdit" runat="server" CommandName="cmEdit" CausesValidation="false" Text="Edit" />
                                <asp:LinkButton ID="lnkDelete" runat="server" CommandName="cmDelete" CausesValidation="false" Text="Delete" />
                            </ItemTemplate>
                        </asp:TemplateField>
                        <asp:BoundField DataField="OptionName" HeaderText="Option" />
                    </Columns>
                </asp:GridView>
                <div id="ErrMsg" runat="server"></div>
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>

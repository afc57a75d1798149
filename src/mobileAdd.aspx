<%@ Page Inherits="wd03m.mobileAdd" AutoEventWireup="false" ContentType="text/html; charset=utf-8" %>
<%@ Register TagPrefix="mobile" Namespace="System.Web.UI.MobileControls" Assembly="System.Web.Mobile" %>
<mobile:Form id="Form1" runat="server">
タイトル: <mobile:TextBox id="txtTitle" runat="server" />
<mobile:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtTitle" ErrorMessage="タイトルを入力してください" /><br />
説明: <mobile:TextBox id="txtDescription" runat="server" /><br />
カテゴリ: <mobile:SelectionList id="slstCategories" runat="server" DataValueField="CategoryID" DataTextField="CategoryName" />
<mobile:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="slstCategories" ErrorMessage="カテゴリを選んでください" /><br />
<mobile:Command id="cmdSave" runat="server" Text="保存" />
</mobile:Form>
<mobile:Form id="Form2" runat="server">
<mobile:TextView id="txtvMessage" runat="server" /><br />
<mobile:Command id="cmdBack2" runat="server" Text="戻る" CausesValidation="False" />
</mobile:Form>

<%@ Page AutoEventWireup="false" ValidateRequest="false" Inherits="MenuDesigner.MenuDesignerPage" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<%@ Register TagPrefix="demo" Namespace="Karamasoft.WebControls" Assembly="LiveDemo" %>
<html>
<head><meta charset="utf-8" /><title>Menu Designer</title></head>
<body>
<form runat="server">
  <div><asp:Image id="imgKaramasoft" runat="server" ImageUrl="Images/Logo.gif" AlternateText="Logo" />
    <asp:Label id="lblHeader" runat="server" Text="Menu Designer" /></div>
  <div><asp:ImageButton id="ibNewMenu" runat="server" ImageUrl="Images/NewMenu.gif" AlternateText="New Menu" /> <asp:ImageButton id="ibOpenMenu" runat="server" ImageUrl="Images/OpenMenu.gif" AlternateText="Open" /> <asp:ImageButton id="ibSaveMenu" runat="server" ImageUrl="Images/SaveMenu.gif" AlternateText="Save" />
    <asp:Image id="imgLblLeft1" runat="server" ImageUrl="Images/LabelLeft.gif" AlternateText="" />
    <asp:Label id="lblMenuSource" runat="server" Text="Menu Source XML File" />
    <input type="text" id="BrowseText" runat="server" size="60" /></div>
  <div><asp:ImageButton id="ibOpenDB" runat="server" ImageUrl="Images/OpenDB.gif" AlternateText="Open from database" /> <asp:ImageButton id="ibSaveDB" runat="server" ImageUrl="Images/SaveDB.gif" AlternateText="Save to database" />
    <asp:Image id="imgLblLeft5" runat="server" ImageUrl="Images/LabelLeft.gif" AlternateText="" />
    <asp:Label id="lblConnStr" runat="server" Text="Connection String" />
    <asp:TextBox id="txtConnStr" runat="server" Columns="50" />
    <asp:Image id="imgLblLeft6" runat="server" ImageUrl="Images/LabelLeft.gif" AlternateText="" />
    MenuID <asp:TextBox id="txtMenuID" runat="server" Columns="10" /></div>
  <div><asp:Label id="lblStatus" runat="server" /> <asp:Label id="lblMenuModified" runat="server" Text="(modified)" /></div>
  <table><tr><td valign="top">
    <asp:Image id="imgLblLeft2" runat="server" ImageUrl="Images/LabelLeft.gif" AlternateText="" />
    <asp:Label id="lblMenuTree" runat="server" Text="Menu Tree" />
    <div><asp:ImageButton id="ibAddItem" runat="server" ImageUrl="Images/AddItem.gif" AlternateText="Add Item" /> <asp:ImageButton id="ibDelete" runat="server" ImageUrl="Images/Delete.gif" AlternateText="Delete" /> <asp:ImageButton id="ibMoveUp" runat="server" ImageUrl="Images/MoveUp.gif" AlternateText="Move Up" /> <asp:ImageButton id="ibMoveDown" runat="server" ImageUrl="Images/MoveDown.gif" AlternateText="Move Down" /> <asp:ImageButton id="ibMoveLeft" runat="server" ImageUrl="Images/MoveLeft.gif" AlternateText="Move Left" /> <asp:ImageButton id="ibMoveRight" runat="server" ImageUrl="Images/MoveRight.gif" AlternateText="Move Right" /></div>
    <ie:TreeView id="tv" runat="server"><ie:TreeNode Text="Menu" /></ie:TreeView>
  </td><td valign="top">
    <asp:Image id="imgLblLeft3" runat="server" ImageUrl="Images/LabelLeft.gif" AlternateText="" />
    <asp:Label id="lblMenuProperties" runat="server" Text="Menu Properties" />
    <ie:TabStrip id="ts" runat="server" TargetID="mp">
      <ie:Tab Text="Menu" /><ie:TabSeparator /><ie:Tab Text="Group" /><ie:TabSeparator /><ie:Tab Text="Item" />
    </ie:TabStrip>
    <ie:MultiPage id="mp" runat="server">
    <ie:PageView runat="server">
      <div>Layout <asp:DropDownList id="ddlMenu_Layout" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Menu_OnSelectedIndexChanged" /></div>
      <div>ContextMenu <asp:DropDownList id="ddlMenu_ContextMenu" runat="server" AutoPostBack="True" OnSelectedIndexChanged="ddlMenu_ContextMenu_OnSelectedIndexChanged" /></div>
      <div>OpenOnClick <asp:DropDownList id="ddlMenu_OpenOnClick" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Menu_OnSelectedIndexChanged" /></div>
      <div>HighlightPath <asp:DropDownList id="ddlMenu_HighlightPath" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Menu_OnSelectedIndexChanged" /></div>
      <div>DisableSelectedItem <asp:DropDownList id="ddlMenu_DisableSelectedItem" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Menu_OnSelectedIndexChanged" /></div>
      <div>PathFindingMethod <asp:DropDownList id="ddlMenu_PathFindingMethod" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Menu_OnSelectedIndexChanged" /></div>
      <div>ShowPath <asp:DropDownList id="ddlMenu_ShowPath" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Menu_OnSelectedIndexChanged" /></div>
      <div>TabView <asp:DropDownList id="ddlMenu_TabView" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Menu_OnSelectedIndexChanged" /></div>
      <div>MenuOverlay <asp:DropDownList id="ddlMenu_MenuOverlay" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Menu_OnSelectedIndexChanged" /></div>
      <div>UseDefaultRightIcon <asp:DropDownList id="ddlMenu_UseDefaultRightIcon" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Menu_OnSelectedIndexChanged" /></div>
      <div>UseArrowForNoOnClick <asp:DropDownList id="ddlMenu_UseArrowForNoOnClick" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Menu_OnSelectedIndexChanged" /></div>
      <div>MenuItemNowrap <asp:DropDownList id="ddlMenu_MenuItemNowrap" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Menu_OnSelectedIndexChanged" /></div>
      <div>DefaultItemNowrap <asp:DropDownList id="ddlMenu_DefaultItemNowrap" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Menu_OnSelectedIndexChanged" /></div>
      <div>ScriptPath <asp:TextBox id="txtMenu_ScriptPath" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>ImagePath <asp:TextBox id="txtMenu_ImagePath" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>CssFile <asp:TextBox id="txtMenu_CssFile" runat="server" AutoPostBack="True" OnTextChanged="txtMenu_CssFile_OnTextChanged" /></div>
      <div>BaseURL <asp:TextBox id="txtMenu_BaseURL" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>CurrentUser <asp:TextBox id="txtMenu_CurrentUser" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>CurrentUserSessionVar <asp:TextBox id="txtMenu_CurrentUserSessionVar" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>SourceFrame <asp:TextBox id="txtMenu_SourceFrame" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>TargetFrame <asp:TextBox id="txtMenu_TargetFrame" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>TargetFrameOffsetX <asp:TextBox id="txtMenu_TargetFrameOffsetX" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>TargetFrameOffsetY <asp:TextBox id="txtMenu_TargetFrameOffsetY" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <asp:Panel id="pnlMenu_ContextMenu" runat="server">
        <div>ContextMenuSourceID <asp:TextBox id="txtMenu_ContextMenuSourceID" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
        <div>ContextMenuFadeOverlap <asp:TextBox id="txtMenu_ContextMenuFadeOverlap" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      </asp:Panel>
      <div>HideTimeout <asp:TextBox id="txtMenu_HideTimeout" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>ShowTimeout <asp:TextBox id="txtMenu_ShowTimeout" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>ScrollTimeout <asp:TextBox id="txtMenu_ScrollTimeout" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>ScrollIncrement <asp:TextBox id="txtMenu_ScrollIncrement" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultOffsetX <asp:TextBox id="txtMenu_DefaultOffsetX" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultOffsetY <asp:TextBox id="txtMenu_DefaultOffsetY" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>SelectedItemID <asp:TextBox id="txtMenu_SelectedItemID" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>MenuCssClass <asp:TextBox id="txtMenu_MenuCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>MenuItemCssClass <asp:TextBox id="txtMenu_MenuItemCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>MenuItemOverCssClass <asp:TextBox id="txtMenu_MenuItemOverCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>MenuItemClickCssClass <asp:TextBox id="txtMenu_MenuItemClickCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>MenuItemSelectCssClass <asp:TextBox id="txtMenu_MenuItemSelectCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>MenuItemOnPathCssClass <asp:TextBox id="txtMenu_MenuItemOnPathCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>MenuItemWidth <asp:TextBox id="txtMenu_MenuItemWidth" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>MenuItemHeight <asp:TextBox id="txtMenu_MenuItemHeight" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultGroupCssClass <asp:TextBox id="txtMenu_DefaultGroupCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultItemCssClass <asp:TextBox id="txtMenu_DefaultItemCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultItemOverCssClass <asp:TextBox id="txtMenu_DefaultItemOverCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultItemSelectCssClass <asp:TextBox id="txtMenu_DefaultItemSelectCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultItemOnPathCssClass <asp:TextBox id="txtMenu_DefaultItemOnPathCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultItemWidth <asp:TextBox id="txtMenu_DefaultItemWidth" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultItemHeight <asp:TextBox id="txtMenu_DefaultItemHeight" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultLeftIconWidth <asp:TextBox id="txtMenu_DefaultLeftIconWidth" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultLeftIconHeight <asp:TextBox id="txtMenu_DefaultLeftIconHeight" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultRightIconWidth <asp:TextBox id="txtMenu_DefaultRightIconWidth" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultRightIconHeight <asp:TextBox id="txtMenu_DefaultRightIconHeight" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultDisabledItemCssClass <asp:TextBox id="txtMenu_DefaultDisabledItemCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultScrollArrowCssClass <asp:TextBox id="txtMenu_DefaultScrollArrowCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultScrollArrowOverCssClass <asp:TextBox id="txtMenu_DefaultScrollArrowOverCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
      <div>DefaultDisabledScrollArrowCssClass <asp:TextBox id="txtMenu_DefaultDisabledScrollArrowCssClass" runat="server" AutoPostBack="True" OnTextChanged="Menu_OnTextChanged" /></div>
    </ie:PageView>
    <ie:PageView runat="server">
      <div>Layout <asp:DropDownList id="ddlGroup_Layout" runat="server" AutoPostBack="True" OnSelectedIndexChanged="ddlGroup_Layout_OnSelectedIndexChanged" /></div>
      <div>Scrolling <asp:DropDownList id="ddlGroup_Scrolling" runat="server" AutoPostBack="True" OnSelectedIndexChanged="ddlGroup_Scrolling_OnSelectedIndexChanged" /></div>
      <div>Filter <asp:DropDownList id="ddlGroup_Filter" runat="server" AutoPostBack="True" OnSelectedIndexChanged="ddlGroup_Filter_OnSelectedIndexChanged" /></div>
      <div>Transition <asp:DropDownList id="ddlGroup_Transition" runat="server" AutoPostBack="True" OnSelectedIndexChanged="ddlGroup_Transition_OnSelectedIndexChanged" /></div>
      <div>DefaultItemNowrap <asp:DropDownList id="ddlGroup_DefaultItemNowrap" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Group_OnSelectedIndexChanged" /></div>
      <asp:Panel id="pnlGroup_VerticalOpenDirection" runat="server">
        <div>VerticalOpenDirection <asp:DropDownList id="ddlGroup_VerticalOpenDirection" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Group_OnSelectedIndexChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_HorizontalAlign" runat="server">
        <div>HorizontalAlign <asp:DropDownList id="ddlGroup_HorizontalAlign" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Group_OnSelectedIndexChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_HorizontalOpenDirection" runat="server">
        <div>HorizontalOpenDirection <asp:DropDownList id="ddlGroup_HorizontalOpenDirection" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Group_OnSelectedIndexChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_VerticalAlign" runat="server">
        <div>VerticalAlign <asp:DropDownList id="ddlGroup_VerticalAlign" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Group_OnSelectedIndexChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_Scroll" runat="server">
        <asp:Panel id="pnlGroup_VerticalScroll" runat="server">
          <div>AutoScrollHeight <asp:DropDownList id="ddlGroup_AutoScrollHeight" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Group_OnSelectedIndexChanged" /></div>
          <div>ScrollHeight <asp:TextBox id="txtGroup_ScrollHeight" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
        </asp:Panel>
        <asp:Panel id="pnlGroup_HorizontalScroll" runat="server">
          <div>ScrollWidth <asp:TextBox id="txtGroup_ScrollWidth" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
        </asp:Panel>
        <div>ScrollArrowCssClass <asp:TextBox id="txtGroup_ScrollArrowCssClass" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
        <div>ScrollArrowOverCssClass <asp:TextBox id="txtGroup_ScrollArrowOverCssClass" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
        <div>DisabledScrollArrowCssClass <asp:TextBox id="txtGroup_DisabledScrollArrowCssClass" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_Filter_Transparent_" runat="server">
        <div>Filter_Transparent_Opacity <asp:TextBox id="txtGroup_Filter_Transparent_Opacity" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_Filter_Rotation_" runat="server">
        <div>Filter_Rotation_Rotation <asp:DropDownList id="ddlGroup_Filter_Rotation_Rotation" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Group_OnSelectedIndexChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_Filter_DropShadow_" runat="server">
        <div>Filter_DropShadow_Color <asp:TextBox id="txtGroup_Filter_DropShadow_Color" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
        <div>Filter_DropShadow_OffsetX <asp:TextBox id="txtGroup_Filter_DropShadow_OffsetX" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
        <div>Filter_DropShadow_OffsetY <asp:TextBox id="txtGroup_Filter_DropShadow_OffsetY" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_Filter_Gradient_" runat="server">
        <div>Filter_Gradient_GradientType <asp:DropDownList id="ddlGroup_Filter_Gradient_GradientType" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Group_OnSelectedIndexChanged" /></div>
        <div>Filter_Gradient_StartColor <asp:TextBox id="txtGroup_Filter_Gradient_StartColor" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
        <div>Filter_Gradient_EndColor <asp:TextBox id="txtGroup_Filter_Gradient_EndColor" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_Filter_Shadow_" runat="server">
        <div>Filter_Shadow_Direction <asp:TextBox id="txtGroup_Filter_Shadow_Direction" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
        <div>Filter_Shadow_Color <asp:TextBox id="txtGroup_Filter_Shadow_Color" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
        <div>Filter_Shadow_Strength <asp:TextBox id="txtGroup_Filter_Shadow_Strength" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_Transition_Fade_" runat="server">
        <div>Transition_Fade_Overlap <asp:TextBox id="txtGroup_Transition_Fade_Overlap" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_Transition_GradientWipe_" runat="server">
        <div>Transition_GradientWipe_WipeStyle <asp:DropDownList id="ddlGroup_Transition_GradientWipe_WipeStyle" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Group_OnSelectedIndexChanged" /></div>
        <div>Transition_GradientWipe_Motion <asp:DropDownList id="ddlGroup_Transition_GradientWipe_Motion" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Group_OnSelectedIndexChanged" /></div>
        <div>Transition_GradientWipe_GradientSize <asp:TextBox id="txtGroup_Transition_GradientWipe_GradientSize" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
        <div>Transition_GradientWipe_Duration <asp:TextBox id="txtGroup_Transition_GradientWipe_Duration" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_Transition_Iris_" runat="server">
        <div>Transition_Iris_IrisStyle <asp:DropDownList id="ddlGroup_Transition_Iris_IrisStyle" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Group_OnSelectedIndexChanged" /></div>
        <div>Transition_Iris_Motion <asp:DropDownList id="ddlGroup_Transition_Iris_Motion" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Group_OnSelectedIndexChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_Transition_Pixelate_" runat="server">
        <div>Transition_Pixelate_MaxSquare <asp:TextBox id="txtGroup_Transition_Pixelate_MaxSquare" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_Transition_RandomDissolve_" runat="server">
        <div>Transition_RandomDissolve_Duration <asp:TextBox id="txtGroup_Transition_RandomDissolve_Duration" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlGroup_Transition_Wheel_" runat="server">
        <div>Transition_Wheel_Spokes <asp:TextBox id="txtGroup_Transition_Wheel_Spokes" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      </asp:Panel>
      <div>OffsetX <asp:TextBox id="txtGroup_OffsetX" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      <div>OffsetY <asp:TextBox id="txtGroup_OffsetY" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      <div>GroupCssClass <asp:TextBox id="txtGroup_GroupCssClass" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      <div>DefaultItemCssClass <asp:TextBox id="txtGroup_DefaultItemCssClass" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      <div>DefaultItemOverCssClass <asp:TextBox id="txtGroup_DefaultItemOverCssClass" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      <div>DefaultItemSelectCssClass <asp:TextBox id="txtGroup_DefaultItemSelectCssClass" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      <div>DefaultItemOnPathCssClass <asp:TextBox id="txtGroup_DefaultItemOnPathCssClass" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      <div>DefaultItemWidth <asp:TextBox id="txtGroup_DefaultItemWidth" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      <div>DefaultItemHeight <asp:TextBox id="txtGroup_DefaultItemHeight" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      <div>DefaultLeftIconWidth <asp:TextBox id="txtGroup_DefaultLeftIconWidth" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      <div>DefaultLeftIconHeight <asp:TextBox id="txtGroup_DefaultLeftIconHeight" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      <div>DefaultRightIconWidth <asp:TextBox id="txtGroup_DefaultRightIconWidth" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      <div>DefaultRightIconHeight <asp:TextBox id="txtGroup_DefaultRightIconHeight" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
      <div>DisabledItemCssClass <asp:TextBox id="txtGroup_DisabledItemCssClass" runat="server" AutoPostBack="True" OnTextChanged="Group_OnTextChanged" /></div>
    </ie:PageView>
    <ie:PageView runat="server">
      <div>Type <asp:DropDownList id="ddlItem_Type" runat="server" AutoPostBack="True" OnSelectedIndexChanged="ddlItemType_OnSelectedIndexChanged" /></div>
      <div>ItemNowrap <asp:DropDownList id="ddlItem_ItemNowrap" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Item_OnSelectedIndexChanged" /></div>
      <div>Visible <asp:DropDownList id="ddlItem_Visible" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Item_OnSelectedIndexChanged" /></div>
      <div>Caption <asp:TextBox id="txtItem_Caption" runat="server" AutoPostBack="True" OnTextChanged="txtItem_Caption_OnTextChanged" /></div>
      <div>AllowedUsers <asp:TextBox id="txtItem_AllowedUsers" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
      <asp:Panel id="pnlItem_Text1" runat="server">
        <div>Enabled <asp:DropDownList id="ddlItem_Enabled" runat="server" AutoPostBack="True" OnSelectedIndexChanged="Item_OnSelectedIndexChanged" /></div>
        <div>HotKey <asp:TextBox id="txtItem_HotKey" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ClientCall <asp:TextBox id="txtItem_ClientCall" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>PostBackValue <asp:TextBox id="txtItem_PostBackValue" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>URL <asp:TextBox id="txtItem_URL" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>Target <asp:TextBox id="txtItem_Target" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ItemSelectCssClass <asp:TextBox id="txtItem_ItemSelectCssClass" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ItemOnPathCssClass <asp:TextBox id="txtItem_ItemOnPathCssClass" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ItemWidth <asp:TextBox id="txtItem_ItemWidth" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ItemHeight <asp:TextBox id="txtItem_ItemHeight" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ItemToolTip <asp:TextBox id="txtItem_ItemToolTip" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ItemStatus <asp:TextBox id="txtItem_ItemStatus" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ItemOverClientCall <asp:TextBox id="txtItem_ItemOverClientCall" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ItemOutClientCall <asp:TextBox id="txtItem_ItemOutClientCall" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>LeftIcon <asp:TextBox id="txtItem_LeftIcon" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>LeftIconOver <asp:TextBox id="txtItem_LeftIconOver" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>LeftIconWidth <asp:TextBox id="txtItem_LeftIconWidth" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>LeftIconHeight <asp:TextBox id="txtItem_LeftIconHeight" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>RightIcon <asp:TextBox id="txtItem_RightIcon" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>RightIconOver <asp:TextBox id="txtItem_RightIconOver" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>RightIconWidth <asp:TextBox id="txtItem_RightIconWidth" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>RightIconHeight <asp:TextBox id="txtItem_RightIconHeight" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlItem_Text2" runat="server">
      </asp:Panel>
      <asp:Panel id="pnlItem_Image" runat="server">
        <div>ImagePath <asp:TextBox id="txtItem_ImagePath" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ImageOverPath <asp:TextBox id="txtItem_ImageOverPath" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ImageToolTip <asp:TextBox id="txtItem_ImageToolTip" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ImageWidth <asp:TextBox id="txtItem_ImageWidth" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ImageHeight <asp:TextBox id="txtItem_ImageHeight" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlItem_Separator" runat="server">
        <div>SeparatorImage <asp:TextBox id="txtItem_SeparatorImage" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>SeparatorCssClass <asp:TextBox id="txtItem_SeparatorCssClass" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>SeparatorWidth <asp:TextBox id="txtItem_SeparatorWidth" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>SeparatorHeight <asp:TextBox id="txtItem_SeparatorHeight" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlItem_ServerControl" runat="server">
        <div>ServerControlID <asp:TextBox id="txtItem_ServerControlID" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
      </asp:Panel>
      <asp:Panel id="pnlItem_ItemCss" runat="server">
        <div>ItemCssClass <asp:TextBox id="txtItem_ItemCssClass" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
        <div>ItemOverCssClass <asp:TextBox id="txtItem_ItemOverCssClass" runat="server" AutoPostBack="True" OnTextChanged="Item_OnTextChanged" /></div>
      </asp:Panel>
    </ie:PageView>
    </ie:MultiPage>
  </td></tr></table>
  <div><asp:Image id="imgLblLeft4" runat="server" ImageUrl="Images/LabelLeft.gif" AlternateText="" />
    <asp:Label id="lblMenuCss" runat="server" Text="Menu CSS" /> <asp:ImageButton id="ibRefreshMenu" runat="server" ImageUrl="Images/RefreshMenu.gif" AlternateText="Refresh" /></div>
  <asp:TextBox id="txtMenuCss" runat="server" TextMode="MultiLine" Rows="6" Columns="100" />
  <div>XML</div>
  <asp:TextBox id="txtXml" runat="server" TextMode="MultiLine" Rows="6" Columns="100" />
  <asp:TextBox id="txtItemCount" runat="server" style="display:none" />
  <div><asp:Label id="lblDHTMLMenu" runat="server" Text="Live demo" /></div>
  <demo:UltimateMenu id="um" runat="server" />
  <asp:Label id="lblCopyright" runat="server" />
</form>
</body>
</html>

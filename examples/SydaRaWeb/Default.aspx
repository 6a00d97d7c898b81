<%@ Page Language="C#" %>
<html>
<head><title>SydaRa.Web controls</title></head>
<body>
<form runat="server">
<menu:MainMenu runat="server" Align="left">
  <menu:MenuItem runat="server" NavigateURL="~/Default.aspx" Selected="true">Controls</menu:MenuItem>
  <menu:MenuItem runat="server" NavigateURL="~/Admin.aspx">Admin</menu:MenuItem>
  <menu:MenuItem runat="server" NavigateURL="http://127.0.0.1:8081/webservices/webservice.asmx" CssClass="external">Vendor</menu:MenuItem>
</menu:MainMenu>

<sr:BorderTable runat="server" ImgRoot="img/border/" BGColor="White">
  <sr:BorderCell runat="server">First cell</sr:BorderCell>
  <sr:BorderCell runat="server" BGColor="LightYellow">Second cell</sr:BorderCell>
</sr:BorderTable>

<gallery:ImageGallery runat="server" Heading="Gallery" SubHeading="Shots" DefaultImgPreviewPath="img/" PreviewImgWidth="300">
  <gallery:GalleryGroup runat="server" Name="Wide">
    <gallery:GalleryItem runat="server" URL="img/wide.png" Alt="A wide picture" />
  </gallery:GalleryGroup>
  <gallery:GalleryGroup runat="server" Name="Narrow">
    <gallery:GalleryItem runat="server" URL="img/narrow.png" Alt="A narrow picture" />
  </gallery:GalleryGroup>
</gallery:ImageGallery>

<sr:Image runat="server" ImageUrl="img/wide.png" Width="200" />
<sr:Image runat="server" ImageUrl="img/narrow.png" Width="200" />
</form>
</body>
</html>

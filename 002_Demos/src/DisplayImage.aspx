<%@ Page Language="C#" EnableViewState="false" %>
<%@ Import Namespace="System.Drawing" %>
<%@ Import Namespace="System.Drawing.Imaging" %>
<script runat="server">
// The image that the SignName control shows in View mode (<img src='DisplayImage.aspx'>): the
// signature the application keeps in Session["SignatureCoordinate"] (SignName.SignatureCoordinate,
// "x~y~w~h:" per point) drawn as a PNG, black points on white, at Session["SignatureSize"]
// (a Size; 400x120, SignName's default, when absent).
protected void Page_Load(object sender, EventArgs e)
{
    Size size = Session["SignatureSize"] is Size ? (Size)Session["SignatureSize"] : new Size(400, 120);
    string coords = Session["SignatureCoordinate"] as string ?? "";
    using (Bitmap bmp = new Bitmap(size.Width, size.Height))
    using (Graphics g = Graphics.FromImage(bmp))
    {
        g.Clear(Color.White);
        foreach (string point in coords.Split(':'))
        {
            string[] xy = point.Split('~');
            if (xy.Length == 4)
                g.FillRectangle(Brushes.Black, float.Parse(xy[0]), float.Parse(xy[1]), float.Parse(xy[2]), float.Parse(xy[3]));
        }
        Response.Clear();
        Response.ContentType = "image/png";
        using (System.IO.MemoryStream ms = new System.IO.MemoryStream())
        {
            bmp.Save(ms, ImageFormat.Png);
            ms.WriteTo(Response.OutputStream);
        }
        Response.End();
    }
}
</script>

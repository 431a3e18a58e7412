// Stand-in for the ComponentOne C1PdfDocument (C1.C1Pdf), written from the callers in this code base.
// It hands the work on to PDFsharp: pages, text, images, rectangles, bookmarks, named targets,
// file attachments and the owner password go into a real PDF file. Positions are in points.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.CompilerServices;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;
using PdfSharp.Pdf.Annotations;

namespace C1.C1Pdf
{
   public enum CompressionEnum { None, BestSpeed, BestCompression }
   public enum FontTypeEnum { Standard, TrueType, Embedded }
   public enum ImageQualityEnum { Low, Medium, High }
   public enum ImageSizeModeEnum { Clip, Stretch, Scale }
   public enum AttachmentIconEnum { Paperclip, PushPin, Tag, Graph }

   public class DocumentInfo
   {
      public string Title { get; set; } = "";
   }

   public class Security
   {
      public bool AllowEditContent { get; set; } = true;
      public string OwnerPassword { get; set; } = "";
   }

   public class PageCollection
   {
      private readonly C1PdfDocument moOwner;

      internal PageCollection(C1PdfDocument owner) { moOwner = owner; }

      public int Count => moOwner.Document.PageCount;

      public void Clear() => moOwner.ClearPages();
   }

   /// <summary>
   /// The drawing behind images that some platforms cannot play back (metafiles), at the image's
   /// size in pixels, so that a page draws it as text and lines, as a metafile's records would be.
   /// </summary>
   internal static class ImageCache
   {
      private static readonly ConditionalWeakTable<Image, Tuple<Size, Action<XGraphics>>> Drawings = new ConditionalWeakTable<Image, Tuple<Size, Action<XGraphics>>>();

      public static void Add(Image image, Size size, Action<XGraphics> draw) => Drawings.Add(image, Tuple.Create(size, draw));

      public static Tuple<Size, Action<XGraphics>> Find(Image image) => Drawings.TryGetValue(image, out Tuple<Size, Action<XGraphics>> drawing) ? drawing : null;
   }

   /// <summary>Finds font files by family name through fontconfig where Windows fonts are not at hand.</summary>
   internal sealed class SystemFontResolver : IFontResolver
   {
      private static readonly Dictionary<string, byte[]> Fonts = new Dictionary<string, byte[]>();

      public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic)
         => new FontResolverInfo(familyName + (isBold ? ":bold" : "") + (isItalic ? ":italic" : ""));

      public byte[] GetFont(string faceName)
      {
         lock (Fonts)
         {
            if (!Fonts.TryGetValue(faceName, out byte[] laData))
            {
               ProcessStartInfo loStart = new ProcessStartInfo("fc-match", "-f %{file} \"" + faceName.Replace("\"", "") + "\"")
               {
                  RedirectStandardOutput = true,
                  UseShellExecute = false,
                  CreateNoWindow = true,
               };
               using (Process loProcess = Process.Start(loStart))
               {
                  string lsFile = loProcess.StandardOutput.ReadToEnd().Trim();
                  loProcess.WaitForExit();
                  laData = File.ReadAllBytes(lsFile);
               }
               Fonts[faceName] = laData;
            }
            return laData;
         }
      }
   }

   public class C1PdfDocument : IDisposable
   {
      private int miCurrentPage = -1;
      private XGraphics moGraphics;
      private readonly List<PdfOutline> moOutlineLevels = new List<PdfOutline>();
      private readonly Dictionary<string, Tuple<int, RectangleF>> moTargets = new Dictionary<string, Tuple<int, RectangleF>>();

      static C1PdfDocument()
      {
         if (Environment.OSVersion.Platform == PlatformID.Win32NT) GlobalFontSettings.UseWindowsFontsUnderWindows = true;
         else if (GlobalFontSettings.FontResolver == null) GlobalFontSettings.FontResolver = new SystemFontResolver();
      }

      public C1PdfDocument()
      {
         Document = new PdfDocument();
         Pages = new PageCollection(this);
         NewPage();
      }

      internal PdfDocument Document { get; private set; }
      public DocumentInfo DocumentInfo { get; } = new DocumentInfo();
      public Security Security { get; } = new Security();
      public PageCollection Pages { get; }
      public bool UseFastTextOut { get; set; }
      public CompressionEnum Compression { get; set; } = CompressionEnum.BestSpeed;
      public FontTypeEnum FontType { get; set; } = FontTypeEnum.TrueType;
      public ImageQualityEnum ImageQuality { get; set; } = ImageQualityEnum.High;

      private PdfPage Page => Document.Pages[miCurrentPage];

      public int CurrentPage
      {
         get => miCurrentPage;
         set
         {
            if (value == miCurrentPage) return;
            CloseGraphics();
            miCurrentPage = value;
         }
      }

      /// <summary>The whole current page, in points; US Letter when there is no page.</summary>
      public RectangleF PageRectangle
      {
         get
         {
            if (miCurrentPage < 0) return Landscape ? new RectangleF(0, 0, 792, 612) : new RectangleF(0, 0, 612, 792);
            return new RectangleF(0, 0, (float)Page.Width.Point, (float)Page.Height.Point);
         }
      }

      /// <summary>Turns the current page; later pages take the same orientation.</summary>
      public bool Landscape
      {
         get => mbLandscape;
         set
         {
            mbLandscape = value;
            if (miCurrentPage < 0) return;
            CloseGraphics();
            Page.Orientation = value ? PdfSharp.PageOrientation.Landscape : PdfSharp.PageOrientation.Portrait;
         }
      }
      private bool mbLandscape;

      internal void ClearPages()
      {
         CloseGraphics();
         while (Document.PageCount > 0) Document.Pages.RemoveAt(0);
         Document.Outlines.Clear();
         moOutlineLevels.Clear();
         miCurrentPage = -1;
      }

      public void NewPage()
      {
         CloseGraphics();
         PdfPage loPage = Document.AddPage();
         loPage.Size = PdfSharp.PageSize.Letter;
         loPage.Orientation = mbLandscape ? PdfSharp.PageOrientation.Landscape : PdfSharp.PageOrientation.Portrait;
         miCurrentPage = Document.PageCount - 1;
      }

      private XGraphics Graphics
      {
         get
         {
            if (miCurrentPage < 0) NewPage();
            return moGraphics ?? (moGraphics = XGraphics.FromPdfPage(Page, XGraphicsPdfPageOptions.Append));
         }
      }

      private XGraphics Measure => moMeasure ?? (moMeasure = XGraphics.CreateMeasureContext(new XSize(612, 792), XGraphicsUnit.Point, XPageDirection.Downwards));
      private XGraphics moMeasure;

      private void CloseGraphics()
      {
         moGraphics?.Dispose();
         moGraphics = null;
      }

      internal static XFont ToXFont(Font font, double scale = 1)
      {
         XFontStyleEx liStyle = (font.Bold ? XFontStyleEx.Bold : 0) | (font.Italic ? XFontStyleEx.Italic : 0) | (font.Underline ? XFontStyleEx.Underline : 0);
         return new XFont(font.FontFamily.Name, font.SizeInPoints * scale, liStyle);
      }

      internal static XColor ToXColor(Color color) => XColor.FromArgb(color.A, color.R, color.G, color.B);

      private static XBrush ToXBrush(Brush brush) => new XSolidBrush(ToXColor(brush is SolidBrush b ? b.Color : Color.Black));

      private List<string> WrapLines(string text, XFont font, double width) => WrapLines(text, font, width, Measure);

      /// <summary>Breaks text into lines that fit the width (if above 0), at spaces and at line breaks.</summary>
      internal static List<string> WrapLines(string text, XFont font, double width, XGraphics measure)
      {
         List<string> loLines = new List<string>();
         foreach (string lsParagraph in (text ?? "").Replace("\r\n", "\n").Split('\n'))
         {
            string lsLine = "";
            foreach (string lsWord in lsParagraph.Split(' '))
            {
               string lsTry = lsLine.Length == 0 ? lsWord : lsLine + " " + lsWord;
               if (lsLine.Length > 0 && width > 0 && measure.MeasureString(lsTry, font).Width > width)
               {
                  loLines.Add(lsLine);
                  lsLine = lsWord;
               }
               else
               {
                  lsLine = lsTry;
               }
            }
            loLines.Add(lsLine);
         }
         return loLines;
      }

      public SizeF MeasureString(string text, Font font, float width)
      {
         XFont loFont = ToXFont(font);
         double lfWidest = 0;
         List<string> loLines = WrapLines(text, loFont, width);
         foreach (string s in loLines) lfWidest = Math.Max(lfWidest, Measure.MeasureString(s, loFont).Width);
         return new SizeF((float)lfWidest, (float)(loLines.Count * loFont.GetHeight()));
      }

      public void DrawString(string text, Font font, Brush brush, RectangleF rect) => DrawString(text, font, brush, rect, null);

      public void DrawString(string text, Font font, Brush brush, RectangleF rect, StringFormat format)
      {
         XFont loFont = ToXFont(font);
         XBrush loBrush = ToXBrush(brush);
         double lfLine = loFont.GetHeight(), y = rect.Y;
         StringAlignment liAlign = format?.Alignment ?? StringAlignment.Near;
         foreach (string s in WrapLines(text, loFont, rect.Width))
         {
            double w = Measure.MeasureString(s, loFont).Width;
            double x = liAlign == StringAlignment.Center ? rect.X + (rect.Width - w) / 2 : liAlign == StringAlignment.Far ? rect.Right - w : rect.X;
            // An empty line draws nothing: opening the page for it would leave an empty content stream.
            if (s.Length > 0) Graphics.DrawString(s, loFont, loBrush, new XRect(x, y, w, lfLine), XStringFormats.TopLeft);
            y += lfLine;
         }
      }

      public void DrawRectangle(Pen pen, RectangleF rect)
         => Graphics.DrawRectangle(new XPen(ToXColor(pen.Color), pen.Width), rect.X, rect.Y, rect.Width, rect.Height);

      public void FillRectangle(Brush brush, RectangleF rect)
         => Graphics.DrawRectangle(ToXBrush(brush), rect.X, rect.Y, rect.Width, rect.Height);

      /// <summary>Scale keeps the aspect ratio inside the box, Stretch fills it, Clip keeps the natural size.</summary>
      public void DrawImage(Image image, RectangleF rect, ContentAlignment align, ImageSizeModeEnum mode)
      {
         Tuple<Size, Action<XGraphics>> loDrawing = ImageCache.Find(image);
         Size loSource = loDrawing?.Item1 ?? image.Size;
         XImage loImage = null;
         if (loDrawing == null)
         {
            MemoryStream loStream = new MemoryStream();
            image.Save(loStream, ImageQuality == ImageQualityEnum.High ? ImageFormat.Png : ImageFormat.Jpeg);
            loStream.Position = 0;
            loImage = XImage.FromStream(loStream);
         }
         double w = rect.Width, h = rect.Height;
         if (mode == ImageSizeModeEnum.Clip)
         {
            w = image.Width / (double)image.HorizontalResolution * 72;
            h = image.Height / (double)image.VerticalResolution * 72;
         }
         else if (mode == ImageSizeModeEnum.Scale)
         {
            double lfScale = Math.Min(rect.Width / (double)loSource.Width, rect.Height / (double)loSource.Height);
            w = loSource.Width * lfScale;
            h = loSource.Height * lfScale;
         }
         string lsAlign = align.ToString();
         double x = lsAlign.EndsWith("Left") ? rect.X : lsAlign.EndsWith("Right") ? rect.Right - w : rect.X + (rect.Width - w) / 2;
         double y = lsAlign.StartsWith("Top") ? rect.Y : lsAlign.StartsWith("Bottom") ? rect.Bottom - h : rect.Y + (rect.Height - h) / 2;
         if (loImage != null)
         {
            Graphics.DrawImage(loImage, x, y, w, h);
            return;
         }
         XGraphicsState loState = Graphics.Save();
         Graphics.TranslateTransform(x, y);
         Graphics.ScaleTransform(w / loSource.Width, h / loSource.Height);
         Graphics.IntersectClip(new XRect(0, 0, loSource.Width, loSource.Height));
         loDrawing.Item2(Graphics);
         Graphics.Restore(loState);
      }

      /// <summary>Adds an outline entry under the last entry one level up, pointing at the current page.</summary>
      public void AddBookmark(string text, int level, float y)
      {
         level = Math.Max(0, Math.Min(level, moOutlineLevels.Count));
         PdfOutlineCollection loParent = level == 0 ? Document.Outlines : moOutlineLevels[level - 1].Outlines;
         PdfOutline loOutline = loParent.Add(text, Page, true);
         loOutline.PageDestinationType = PdfPageDestinationType.Xyz;
         loOutline.Top = y;
         moOutlineLevels.RemoveRange(level, moOutlineLevels.Count - level);
         moOutlineLevels.Add(loOutline);
      }

      /// <summary>Names a spot on the current page; links to it resolve when the file is saved.</summary>
      public void AddTarget(string name, RectangleF rect) => moTargets[name] = Tuple.Create(miCurrentPage, rect);

      public void AddAttachment(string fileName, RectangleF rect, AttachmentIconEnum icon, Color color)
      {
         PdfDictionary loFile = new PdfDictionary(Document);
         loFile.Elements.SetName("/Type", "/EmbeddedFile");
         loFile.CreateStream(File.ReadAllBytes(fileName));
         Document.Internals.AddObject(loFile);
         PdfDictionary loSpec = new PdfDictionary(Document);
         loSpec.Elements.SetName("/Type", "/Filespec");
         loSpec.Elements.SetString("/F", Path.GetFileName(fileName));
         PdfDictionary loEmbedded = new PdfDictionary(Document);
         loEmbedded.Elements.SetReference("/F", loFile);
         loSpec.Elements["/EF"] = loEmbedded;
         Document.Internals.AddObject(loSpec);
         PdfAnnotation loAnnotation = new PdfTextAnnotation(Document);
         loAnnotation.Elements.SetName("/Subtype", "/FileAttachment");
         loAnnotation.Elements.SetName("/Name", "/" + icon);
         loAnnotation.Elements.SetReference("/FS", loSpec);
         loAnnotation.Color = ToXColor(color);
         loAnnotation.Rectangle = new PdfRectangle(new XRect(rect.X, Page.Height.Point - rect.Bottom, rect.Width, rect.Height));
         Page.Annotations.Add(loAnnotation);
      }

      public void Save(string fileName)
      {
         CloseGraphics();
         Document.Info.Title = DocumentInfo.Title ?? "";
         Document.Options.CompressContentStreams = Compression != CompressionEnum.None;
         Document.Options.NoCompression = Compression == CompressionEnum.None;
         foreach (KeyValuePair<string, Tuple<int, RectangleF>> t in moTargets)
         {
            if (t.Value.Item1 < 0 || t.Value.Item1 >= Document.PageCount) continue;
            PdfPage loPage = Document.Pages[t.Value.Item1];
            PdfArray loDestination = new PdfArray(Document);
            loDestination.Elements.Add(loPage.Reference);
            loDestination.Elements.Add(new PdfName("/XYZ"));
            loDestination.Elements.Add(new PdfReal(t.Value.Item2.Left));
            loDestination.Elements.Add(new PdfReal(loPage.Height.Point - t.Value.Item2.Top));
            loDestination.Elements.Add(PdfNull.Value);
            Dests.Elements["/" + t.Key.Replace(' ', '_')] = loDestination;
         }
         if (!string.IsNullOrEmpty(Security.OwnerPassword))
         {
            Document.SecuritySettings.OwnerPassword = Security.OwnerPassword;
            Document.SecuritySettings.PermitModifyDocument = Security.AllowEditContent;
            Document.SecuritySettings.PermitAnnotations = Security.AllowEditContent;
         }
         Document.Save(fileName);
      }

      private PdfDictionary Dests
      {
         get
         {
            PdfDictionary loDests = Document.Internals.Catalog.Elements.GetDictionary("/Dests");
            if (loDests == null)
            {
               loDests = new PdfDictionary(Document);
               Document.Internals.AddObject(loDests);
               Document.Internals.Catalog.Elements.SetReference("/Dests", loDests);
            }
            return loDests;
         }
      }

      public void Dispose()
      {
         CloseGraphics();
         moMeasure?.Dispose();
         Document?.Dispose();
         Document = null;
      }
   }
}

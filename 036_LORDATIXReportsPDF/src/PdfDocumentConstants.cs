namespace LORDATIX.Reports.PDF;

/// <summary>
/// Icon used when adding an attachment to a PDF document.
/// </summary>
public enum AttachmentIcon
{
  /// <summary>
  /// Paperclip icon
  /// </summary>
  Paperclip,

  /// <summary>
  /// Pushpin icon
  /// </summary>
  PushPin,

  /// <summary>
  /// Tag icon
  /// </summary>
  Tag,

  /// <summary>
  /// Graph icon
  /// </summary>
  Graph
}

/// <summary>
/// Style list items should use
/// </summary>
public enum ListStyle
{
  /// <summary>
  /// No list style identifier
  /// </summary>
  None,

  /// <summary>
  /// Bullet list item
  /// </summary>
  Bullet
}

/// <summary>
/// Heading and paragraph styles for a PDF document.
/// </summary>
public enum eStyle
{
  /// <summary>
  /// None has no entry in PdfDocument.Styles, so passing it to AddParagraph throws.
  /// </summary>
  None,
  Heading1,
  Heading2,
  Heading3,
  Heading4,
  Normal,
  Warning
}

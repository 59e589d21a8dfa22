''' <summary>
''' The sink for the settings page's document events (HTMLDocumentEvents2), which IEEvents2
''' advises when a page is complete. The page is read back through its post, so none of its
''' document events is handled.
''' </summary>
Public Class IEHTMLDocumentEvents
    Implements mshtml.HTMLDocumentEvents2
End Class

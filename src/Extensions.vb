' Extends three base data classes with extra settable properties and copy constructors, and wraps
' a WPF DocumentPaginator so that the last printed page carries a footer block. Each copy
' constructor takes the named members from a base instance, while the added properties start at
' their initial values. The wrapper caches the page count once at construction and forwards size,
' count and source to the inner paginator. GetPage rebuilds each page as a new visual tree; for
' the cached last index it shrinks the original content vertically and draws a rule, two
' checkboxes with labels, and date and signature lines in the space freed at the bottom.
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media


''' <summary>
''' Adds two plain settable fields to the base node type; the second constructor copies four node
''' members from an existing instance, leaving isOE False and Mastercode empty.
''' </summary>
Public Class A4LinkedChildNodesAllLinkingTargetD
    Inherits A4Library.A4LinkedChildNodesAllLinkingTarget

    Private _isOE As Boolean = False
    Public Property isOE() As Boolean
        Get
            Return _isOE
        End Get
        Set
            _isOE = Value
        End Set
    End Property
    Private _Mastercode As String = ""

    Public Sub New()
    End Sub
    Public Sub New(ByVal a As A4Library.A4LinkedChildNodesAllLinkingTarget)
        Me.AssemblyGroupNodeId = a.AssemblyGroupNodeId
        Me.ParentNodeId = a.ParentNodeId
        Me.AssemblyGroupName = a.AssemblyGroupName
        Me.HasChilds = a.HasChilds
    End Sub

    Public Property Mastercode() As String
        Get
            Return _Mastercode
        End Get
        Set
            _Mastercode = Value
        End Set
    End Property
End Class

''' <summary>
''' Adds editable extras to a part record; the copy constructor at the bottom of the constructors
''' copies eight members from the base instance, and every added property keeps its initializer
''' value ("" or False) until set.
''' </summary>
Public Class A4PartsEurotaxByTecdocD
    Inherits net.telvodorsrl.functions.A4PartsEurotaxByTecdoc

    Private _tempario As String = ""
    Private _principale As Boolean = False
    Private _type_code_OE As String = ""
    Private _allestimento_OE As String = ""
    Private _periodo_produzione_OE As String = ""
    Private _mostra_info_aggiuntive As Boolean = False

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal a As net.telvodorsrl.functions.A4PartsEurotaxByTecdoc)
        Me.GenericArticle = a.GenericArticle
        Me.Grouptext = a.Grouptext
        Me.Mastercode = a.Mastercode
        Me.Mastertext = a.Mastertext
        Me.Partnumber = a.Partnumber
        Me.Price = a.Price
        Me.Side = a.Side
        Me.SubGrouptext = a.SubGrouptext
    End Sub
    Public Property tempario() As String
        Get
            Return _tempario
        End Get
        Set
            _tempario = Value
        End Set
    End Property

    Public Property principale() As Boolean
        Get
            Return _principale
        End Get
        Set
            _principale = Value
        End Set
    End Property

    Public Property type_code_OE() As String
        Get
            Return _type_code_OE
        End Get
        Set
            _type_code_OE = Value
        End Set
    End Property

    Public Property allestimento_OE() As String
        Get
            Return _allestimento_OE
        End Get
        Set
            _allestimento_OE = Value
        End Set
    End Property

    Public Property periodo_produzione_OE() As String
        Get
            Return _periodo_produzione_OE
        End Get
        Set
            _periodo_produzione_OE = Value
        End Set
    End Property

    Public Property mostra_info_aggiuntive() As Boolean
        Get
            Return _mostra_info_aggiuntive
        End Get
        Set
            _mostra_info_aggiuntive = Value
        End Set
    End Property

End Class

''' <summary>
''' Adds a text field and an array of national codes to a generic-article record, with a copy
''' constructor for four base members.
''' </summary>
Public Class A4GenericArticlesByManufacturer6D
    Inherits A4Library.A4GenericArticlesByManufacturer6

#Region "Members"
    Private _tempario As String = ""
    ''' <summary>
    ''' Has no initializer, so ikecodes is Nothing until assigned, including after either
    ''' constructor; readers must check before indexing.
    ''' </summary>
    Private _ikecodes As net.telvodorsrl.functions.EurotaxNationalCodes()
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(ByVal a As A4Library.A4GenericArticlesByManufacturer6)
        Me.ArticleNormName = a.ArticleNormName
        Me.BrandName = a.BrandName
        Me.BrandNo = a.BrandNo
        Me.GenericArticleId = a.GenericArticleId
    End Sub
#End Region

#Region "Properties"
    Public Property tempario() As String
        Get
            Return _tempario
        End Get
        Set
            _tempario = Value
        End Set
    End Property

    Public Property ikecodes() As net.telvodorsrl.functions.EurotaxNationalCodes()
        Get
            Return _ikecodes
        End Get
        Set
            _ikecodes = Value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Decorates another paginator: every page is served by the inner paginator, and only the page
''' whose index equals the count cached at construction minus one gets extra drawing.
''' </summary>
Public Class DocumentPaginatorWrapper
    Inherits DocumentPaginator

    Private m_paginator As DocumentPaginator
    ''' <summary>
    ''' Snapshot of the inner page count taken once; GetPage compares against this, not against the
    ''' live PageCount.
    ''' </summary>
    Private m_pageCount As Integer = 0

    ''' <summary>
    ''' m_paginator is assigned before anything can throw, so the wrapper stays usable; if
    ''' ComputePageCount fails the exception is swallowed, m_pageCount stays 0, and no index can
    ''' match 0 - 1, so no footer is drawn.
    ''' </summary>
    Public Sub New(ByVal _paginator As DocumentPaginator)

        Try
            Me.m_paginator = _paginator
            ' Forces full pagination so that PageCount holds the real total rather than a partial
            ' count.
            Me.m_paginator.ComputePageCount()
            Me.m_pageCount = Me.m_paginator.PageCount
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh DocumentPage whose visual is box; footer visuals are added first and the
    ''' original content last, so the original renders above them where they overlap.
    ''' </summary>
    Public Overrides Function GetPage(ByVal _pageNumber As Integer) As System.Windows.Documents.DocumentPage

        'Creating the container visual for the new document page
        Dim box As ContainerVisual = New ContainerVisual()

        'Obtaining the real document page and storing it in the container
        Dim page As DocumentPage = m_paginator.GetPage(_pageNumber)

        Try
            ' Create a new container visual to which to add the content of the original document and text elements.
            Dim container As New ContainerVisual()

            ' Add the original document's visuals to the container visual that we created.
            container.Children.Add(page.Visual)

            ' Zero-based index test: with a cached count of 3, only page index 2 gets the footer.
            If (_pageNumber = Me.m_pageCount - 1) Then


                ' Create a matrix to scale down the visual that we added to the container visual so that the additional text fits.
                container.Transform = New MatrixTransform(1.0, 0.0, 0.0, 0.94, 0.0, 0.0)

                ' Create the drawing element to add to the page and render the text to add.
                Dim contentLeft = page.ContentBox.Left
                ' All footer positions are offsets above the content box's bottom edge: the rule
                ' sits 65 units up, the checkboxes span 54 to 44 up, the labels start 55 up, and
                ' the date and signature lines sit 15 up.
                Dim contentRight = page.ContentBox.Right
                Dim contentBottom = page.ContentBox.Bottom
                ' Half the full page width, not of the content box, so the second column starts at
                ' the page centre; for a page 816 wide it starts at x = 408.
                Dim pageMidX = page.Size.Width / 2

                Dim drawingVisualLine1 = New DrawingVisual

                ' The drawing is committed to the visual only when the context is closed, which
                ' the Using block does on exit.
                Using drawingContextLine1 = drawingVisualLine1.RenderOpen
                    drawingContextLine1.DrawLine(
                New System.Windows.Media.Pen(System.Windows.Media.Brushes.Black, 1),
                New Point(contentLeft, contentBottom - 65), New Point(contentRight, contentBottom - 65))
                End Using
                box.Children.Add(drawingVisualLine1)


                Dim drawingVisualRect1 = New DrawingVisual

                Using drawingContextRect1 = drawingVisualRect1.RenderOpen
                    ' Empty square 10 by 10 with no fill, serving as a tick box beside the first
                    ' label.
                    drawingContextRect1.DrawRectangle(
                Nothing, New Pen(Brushes.Black, 1),
                New Rect(New Point(contentLeft, contentBottom - 54), New Point(contentLeft + 10, contentBottom - 44)))
                End Using
                box.Children.Add(drawingVisualRect1)

                Dim drawingVisualString1 = New DrawingVisual
                Using drawingContextString1 = drawingVisualString1.RenderOpen
                    Dim testo As String = "Allegata Stampa - Richiami Ufficiali"
                    Dim formattedText1 As New FormattedText(
                        testo,
                        System.Globalization.CultureInfo.CurrentCulture,
                        FlowDirection.LeftToRight,
                        New Typeface("Arial"),
                        12,
                        Brushes.Black
                    )
                    ' Text starts 20 units right of the box's left edge, leaving a 10-unit gap
                    ' after the 10-wide square.
                    drawingContextString1.DrawText(formattedText1, New Point(contentLeft + 20, contentBottom - 55))
                End Using
                box.Children.Add(drawingVisualString1)

                Dim drawingVisualRect2 = New DrawingVisual

                Using drawingContextRect2 = drawingVisualRect2.RenderOpen
                    ' Same tick box shape as the first one, placed in the right-hand column at
                    ' pageMidX.
                    drawingContextRect2.DrawRectangle(
                Nothing, New Pen(Brushes.Black, 1),
                New Rect(New Point(pageMidX, contentBottom - 54), New Point(pageMidX + 10, contentBottom - 44)))
                End Using
                box.Children.Add(drawingVisualRect2)


                Dim drawingVisualString2 = New DrawingVisual
                Using drawingContextString2 = drawingVisualString2.RenderOpen
                    Dim testo As String = "Allegata Stampa - Lista Controlli Tagliando"
                    Dim formattedText2 As New FormattedText(
                        testo,
                        System.Globalization.CultureInfo.CurrentCulture,
                        FlowDirection.LeftToRight,
                        New Typeface("Arial"),
                        12,
                        Brushes.Black
                    )
                    drawingContextString2.DrawText(formattedText2, New Point(pageMidX + 20, contentBottom - 55))
                End Using
                box.Children.Add(drawingVisualString2)

                Dim drawingVisualString3 = New DrawingVisual
                Using drawingContextString3 = drawingVisualString3.RenderOpen
                    ' The dotted run is a blank line to fill in by hand; it is drawn at the left
                    ' content edge, and the signature line is drawn at pageMidX on the same
                    ' baseline.
                    Dim testo As String = "DATA ................................................."
                    Dim formattedText3 As New FormattedText(
                        testo,
                        System.Globalization.CultureInfo.CurrentCulture,
                        FlowDirection.LeftToRight,
                        New Typeface("Arial"),
                        12,
                        Brushes.Black
                    )
                    drawingContextString3.DrawText(formattedText3, New Point(contentLeft, contentBottom - 15))
                End Using
                box.Children.Add(drawingVisualString3)

                Dim drawingVisualString4 = New DrawingVisual
                Using drawingContextString4 = drawingVisualString4.RenderOpen
                    Dim testo As String = "FIRMA ................................................."
                    Dim formattedText4 As New FormattedText(
                        testo,
                        System.Globalization.CultureInfo.CurrentCulture,
                        FlowDirection.LeftToRight,
                        New Typeface("Arial"),
                        12,
                        Brushes.Black
                    )
                    drawingContextString4.DrawText(formattedText4, New Point(pageMidX, contentBottom - 15))
                End Using
                ' Footer visuals sit directly in box without the scaling transform, so their
                ' coordinates are in full page units.
                box.Children.Add(drawingVisualString4)
            End If


            ' Add the original document's content as well.
            box.Children.Add(container)

        Catch ex As Exception

        End Try
        'Returning the new fresh document page
        Return New DocumentPage(box, m_paginator.PageSize, page.BleedBox, page.ContentBox)

    End Function

    ''' <summary>
    ''' Validity and count come from the inner paginator on each read, so they may differ from the
    ''' cached m_pageCount if the inner paginator repaginates later.
    ''' </summary>
    Public Overrides ReadOnly Property IsPageCountValid() As Boolean
        Get
            Return m_paginator.IsPageCountValid
        End Get
    End Property

    Public Overrides ReadOnly Property PageCount() As Integer
        Get
            Return m_paginator.PageCount
        End Get
    End Property

    ''' <summary>
    ''' Setting the size writes straight through to the inner paginator; the wrapper keeps no size
    ''' of its own, and GetPage stamps each page with the inner PageSize.
    ''' </summary>
    Public Overrides Property PageSize() As System.Windows.Size
        Get
            Return m_paginator.PageSize
        End Get
        Set(ByVal value As System.Windows.Size)
            m_paginator.PageSize = value
        End Set
    End Property

    ''' <summary>
    ''' Reports the inner paginator's source, so callers see the original document as the source
    ''' rather than the wrapper.
    ''' </summary>
    Public Overrides ReadOnly Property Source() As System.Windows.Documents.IDocumentPaginatorSource
        Get
            Return m_paginator.Source
        End Get
    End Property
End Class

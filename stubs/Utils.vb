' Stand-in for the DevExpress controls (DevExpress.Utils): only what ObneTra's forms use, built on
' System.Windows.Forms. No registry serves the real library.
Imports System.IO

Namespace DevExpress.Utils

    Public Enum HorzAlignment
        [Default]
        Center
        Far
    End Enum

    ''' <summary>
    ''' An image strip read from a stream; ImageCollection cuts it into images of its ImageSize.
    ''' </summary>
    Public Class ImageCollectionStreamer
        Friend ReadOnly Strip As Image

        Public Sub New(stream As Stream)
            Using img As Image = Image.FromStream(stream)
                Strip = New Bitmap(img)
            End Using
        End Sub
    End Class

    Public Class ImageCollection
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly list As New ImageList With {.ColorDepth = ColorDepth.Depth32Bit}

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property ImageSize As Size
            Get
                Return list.ImageSize
            End Get
            Set(value As Size)
                list.ImageSize = value
            End Set
        End Property

        Public WriteOnly Property ImageStream As ImageCollectionStreamer
            Set(value As ImageCollectionStreamer)
                list.Images.Clear()
                list.Images.AddStrip(value.Strip)
            End Set
        End Property

        Public ReadOnly Property Images As ImageList.ImageCollection
            Get
                Return list.Images
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseTextOptions As Boolean
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
    End Class

    ''' <summary>
    ''' The font and text options of one control; the font is shown on that control.
    ''' </summary>
    Public Class AppearanceObject
        Private ReadOnly owner As Control

        Public Sub New(owner As Control)
            Me.owner = owner
        End Sub

        Public ReadOnly Property Options As New AppearanceOptions
        Public ReadOnly Property TextOptions As New TextOptions

        Public Property Font As Font
            Get
                Return owner.Font
            End Get
            Set(value As Font)
                owner.Font = value
            End Set
        End Property
    End Class

End Namespace

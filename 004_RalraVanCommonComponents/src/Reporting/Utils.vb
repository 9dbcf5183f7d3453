' Reporting helpers: two functions draw text as a QR code with DevExpress reporting, and a third
' maps a .NET type to a SQL Server parameter type. The first QR function returns an Image. The
' second encodes that Image to bytes in a chosen format. Because CreateQRCodeBarCodeAsByte calls
' CreateQRCodeBarCodeAsImage, both produce the same symbol settings. TypeToSqlDbType keeps no
' state and depends on neither QR function.
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraReports.UI
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging

Namespace Reporting
    Public Class Utils
        Public Shared Function CreateQRCodeBarCodeAsImage(ByVal Text As String,
                                                                  ByVal Width As Integer,
                                                                  ByVal Height As Integer,
                                                                  ByVal ShowText As Boolean) As Drawing.Image

            ' AutoModule lets the control choose the module size so the symbol fits the given
            ' Width and Height.
            Dim barcode As New XRBarCode() With
            {
                .Symbology = New QRCodeGenerator(),
                .Text = Text,
                .Width = Width,
                .Height = Height,
                .AutoModule = True,
                .ShowText = False,
                .BackColor = Color.White,
                .ForeColor = Color.Black
            }

            ' Byte compaction can encode any characters of Text. Level Q keeps roughly a quarter
            ' of the symbol recoverable, and AutoVersion lets the symbol size grow with the data
            ' length.
            CType(barcode.Symbology, QRCodeGenerator).CompactionMode = QRCodeCompactionMode.Byte
            CType(barcode.Symbology, QRCodeGenerator).ErrorCorrectionLevel = QRCodeErrorCorrectionLevel.Q
            CType(barcode.Symbology, QRCodeGenerator).Version = QRCodeVersion.AutoVersion

            ' The barcode is placed in the detail band of a new report before it is rendered. The
            ' report is not kept after this call.
            Dim rep As New DevExpress.XtraReports.UI.XtraReport()
            rep.Bands.Add(New DevExpress.XtraReports.UI.DetailBand())
            rep.Bands(0).Controls.Add(barcode)
            Return barcode.ToImage()
        End Function

        Public Shared Function CreateQRCodeBarCodeAsByte(ByVal Text As String,
                                                               ByVal Width As Integer,
                                                               ByVal Height As Integer,
                                                               ByVal ShowText As Boolean,
                                                               ByVal ImageFormat As ImageFormat) As Byte()


            ' The image is disposed when the Using block ends, after ToArray has copied its bytes
            ' out.
            Using img As Drawing.Image = CreateQRCodeBarCodeAsImage(Text, Width, Height, ShowText)
                Dim Ms As New MemoryStream()
                ' The format decides the encoding. For example, ImageFormat.Png yields PNG file
                ' bytes.
                img.Save(Ms, ImageFormat)
                Return Ms.ToArray()
            End Using

        End Function

        ''' <summary>
        ''' Matching is by exact Type. GetType(Integer) gives Int. GetType(Integer?) and
        ''' GetType(Double) match no case, so both give VarChar.
        ''' </summary>
        Public Shared Function TypeToSqlDbType(ByVal type As Type) As Data.SqlDbType
            Select Case type
                Case GetType(String)
                    Return Data.SqlDbType.VarChar
                Case GetType(Long)
                    Return Data.SqlDbType.BigInt
                Case GetType(Integer)
                    Return Data.SqlDbType.Int
                Case GetType(Short)
                    Return Data.SqlDbType.SmallInt
                Case GetType(DateTime)
                    Return Data.SqlDbType.DateTime
                Case GetType(Boolean)
                    Return Data.SqlDbType.Bit
                Case GetType(Decimal)
                    Return Data.SqlDbType.Decimal
                Case Else
                    Return Data.SqlDbType.VarChar
            End Select
        End Function
    End Class
End Namespace

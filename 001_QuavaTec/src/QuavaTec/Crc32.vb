Namespace QuavaTec
''' <summary>
''' Table-driven CRC-32 built on HashAlgorithm, so ComputeHash and TransformBlock drive HashCore and
''' HashFinal.
''' </summary>
Public Class Crc32
    Inherits System.Security.Cryptography.HashAlgorithm
    'Default polynomial to be used by the algorithm.
    Private Const DefaultPolynomial As Integer = &HEDB88320
    ''' <summary>
    ''' 256 entries, rebuilt from Polynomial on every Initialize call.
    ''' </summary>
    Private CRCTable() As Integer
    ''' <summary>
    ''' Starts with all bits set (&amp;HFFFFFFFF).
    ''' </summary>
    Private CrcValue As Integer = -1
    Private Polynomial As Integer

#Region " Constructors "
    ''' <summary>
    ''' Constructor that sets up the hash size and initializes
    ''' class variables.
    ''' </summary>
    Public Sub New()
        HashSizeValue = 32
        ' Must be set before Initialize, because the table is built from it.
        Polynomial = DefaultPolynomial
        Initialize()
    End Sub
    ''' <summary>
    ''' Overloaded constructor that allows some specification of
    ''' alternative algorithm usage
    ''' </summary>
    ''' <param name="Polynomial">Single integer to replace the
    ''' default CRC32 polynomial to be used by the algorithm.</param>
    Public Sub New(ByVal Polynomial As Integer)
        ' The parameter shadows the field, so Me is needed. It must also precede Initialize.
        Me.Polynomial = Polynomial
        HashSizeValue = 32
        Initialize()
    End Sub
#End Region

#Region " Overridden Public Methods "
    ''' <summary>
    ''' Main calcualation routine. The bulk of the work takes place here.
    ''' </summary>
    ''' <param name="array">Byte array to be processed</param>
    ''' <param name="ibStart">Starting point for calculation</param>
    ''' <param name="cbSize">Size of calculation</param>
    Protected Overrides Sub HashCore( _
    ByVal array() As Byte, ByVal ibStart As Integer, ByVal cbSize As Integer)
        ' Processes array(ibStart) through array(ibStart + cbSize - 1). A cbSize of 0 leaves the
        ' CRC unchanged.
        For CtrX As Integer = ibStart To (ibStart + cbSize) - 1
            ' The low CRC byte XOR the input byte is always 0 to 255, a valid table index.
            Dim indx As Integer = (CrcValue And 255) Xor array(CtrX)

            ' Logical right shift by 8. Integer division keeps the sign, so the mask clears the
            ' top byte. Example: -1 gives -256 \ 256 = -1, which is masked to &H00FFFFFF.
            CrcValue = ((CrcValue And -256) \ 256) And &HFFFFFF

            CrcValue = CrcValue Xor CRCTable(indx)
        Next
    End Sub
    ''' <summary>
    ''' Return CRC calculated as an array of bytes
    ''' </summary>
    ''' <returns>Byte array</returns>
    Protected Overrides Function HashFinal() As Byte()
        ' Final inversion. The bytes come out in the platform byte order, which is little-endian
        ' on Windows x86/x64.
        Dim CrcValueFinal() As Byte = BitConverter.GetBytes(Not (CrcValue))
        Return CrcValueFinal
    End Function
    ''' <summary>
    ''' Sets/Resets initial CRC value to all 1's
    ''' </summary>
    Public Overrides Sub Initialize()
        ' Resets the state so the same instance can hash another buffer.
        CrcValue = -1
        CRCTable = CRCTableMake(Polynomial)
    End Sub
#End Region

#Region " Table Creator "
    ''' <summary>
    ''' Helper function that creates a look up table based on 
    ''' the input polynomial.
    ''' </summary>
    ''' <param name="Polynomial">Integer used in calculations</param>
    ''' <returns>Array of integers stored in polynomial order.</returns>
    Private Shared Function CRCTableMake(ByVal Polynomial As Integer) As Integer()
        ' Entry n is n shifted eight times, with the polynomial XORed in after each shift that
        ' drops a set bit.
        Dim table(255) As Integer
        Dim Crc As Integer
        Dim subCtr As Integer

        For Ctr As Integer = 0 To 255
            Crc = Ctr
            For subCtr = 0 To 7
                If (Crc And 1) = 1 Then
                    ' Logical right shift by 1. Long arithmetic plus the &H7FFFFFFF mask drops the
                    ' sign bit, so the result always fits Int32. Example: -2 gives -1, which
                    ' becomes 2147483647.
                    Crc = Convert.ToInt32((Crc And -2) \ 2L And 2147483647L)
                    Crc = Crc Xor Polynomial
                Else
                    Crc = Convert.ToInt32((Crc And -2) \ 2L And 2147483647L)
                End If
            Next

            table(Ctr) = Crc
        Next
        Return table
    End Function
#End Region

End Class
End Namespace

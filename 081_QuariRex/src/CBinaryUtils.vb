''' <summary>
''' Writes a string as a one-byte character count followed by its characters, and reads it back in
''' the same layout, so StringFromBinary undoes StringToBinary when the writer and reader use the
''' same encoding.
''' </summary>
Public Class CBinaryUtils
	'****************************************************************************************************
	'Private member variables
	'****************************************************************************************************

	'****************************************************************************************************
	'Private constants
	'****************************************************************************************************

	'****************************************************************************************************
	'Class initialization
	'****************************************************************************************************

	'****************************************************************************************************
	'Class destruction
	'****************************************************************************************************

	'****************************************************************************************************
	'Internal functions
	'****************************************************************************************************

	'****************************************************************************************************
	'Public Interface to this class
	'****************************************************************************************************
	Public Shared Sub StringToBinary(ByVal sString As String, ByVal oBin As System.IO.BinaryWriter)
		If sString Is Nothing Then sString = ""
		' The length byte counts characters, not encoded bytes, which is why the reader uses
		' ReadChars. A string longer than 255 characters does not fit in this byte. A Nothing
		' string is written as length 0.
		oBin.Write(CType(Len(sString), Byte))
		oBin.Write(sString.ToCharArray)
	End Sub

	Public Shared Function StringFromBinary(ByVal oBin As System.IO.BinaryReader) As String
		Dim iLen As Byte

		' A length of 0 reads no characters and gives an empty string, so a Nothing that was
		' written comes back as an empty string.
		iLen = oBin.ReadByte
		Return New String(oBin.ReadChars(iLen))
	End Function
End Class

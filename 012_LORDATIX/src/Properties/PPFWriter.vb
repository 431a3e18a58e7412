' Writes one property to a BinaryWriter as a record. The record holds the ID, an Int32 opcode, an
' Int32 element count (-1 for a scalar), a fourth Int32, a name block, and then the value. The
' fourth field is 1 for numeric and byte records, and the character count of the payload text for
' string records. The name block is an Int32 length followed by ASCII name bytes for IDs above
' 1023; other IDs write a single 0. Data types without a Case, such as Boolean, Color, DateTime
' and Double scalars, write nothing at all.
Imports System.IO
Imports System.Text
Imports LORDATIX.Properties

Namespace Properties
    Public NotInheritable Class PPFWriter
        ''' <summary>
        ''' Opcodes are written as the second field. Scalars and arrays of the same element type
        ''' share an opcode and are told apart by the count field.
        ''' </summary>
        Private Const ciDEFAULT_OPCODE As Integer = 17
        Private Const ciDOUBLE_OPCODE As Integer = 5
        Private Const ciINTEGER_OPCODE As Integer = 3
        Private Const ciSINGLE_OPCODE As Integer = 4
        Private Const ciSTRING_OPCODE As Integer = 8
        ''' <summary>
        ''' IDs above this value carry their name in the record; IDs at or below it write a zero
        ''' name length instead.
        ''' </summary>
        Private Const ciFIRST_FIXED_BYTE_VALUE_ID As Integer = 1023

        ''' <summary>
        ''' ASCII encoding turns each non-ASCII character into a single '?', so byte counts equal
        ''' string lengths.
        ''' </summary>
        Private Shared moASCIIEncoder As New ASCIIEncoding

        ''' <summary>
        ''' Holds only shared members, so it is never instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared Sub Write(aoBinaryWriter As BinaryWriter, aoProperty As IProperty)
            Dim loProp As TGByte
            Dim loPropArray As TGByteArray
            Dim loDblPAArray As TGDoubleArray
            Dim loIntProp As TGInt32
            Dim loIntPropArray As TGInt32Array
            Dim loSnglProp As TGSingle
            Dim loSnglArray As TGSingleArray
            Dim loStrProp As TGString
            Dim loStrArray As TGStringArray
            Dim lyBytes() As Byte
            Dim liLength As Integer

            ' Each branch's DirectCast throws InvalidCastException if the object's class does not
            ' match its DataType.
            Select Case aoProperty.DataType
                Case eDataType.DTByte, eDataType.DTInheritedByte
                    loProp = DirectCast(aoProperty, TGByte)
                    aoBinaryWriter.Write(aoProperty.ID)
                    aoBinaryWriter.Write(ciDEFAULT_OPCODE)
                    ' -1 in the count field marks a scalar.
                    aoBinaryWriter.Write(-1)
                    aoBinaryWriter.Write(1)
                    ' The same name block, a length plus raw ASCII bytes with no terminator, is
                    ' repeated in every branch.
                    If (aoProperty.ID > ciFIRST_FIXED_BYTE_VALUE_ID) Then
                        aoBinaryWriter.Write(aoProperty.Name.Length)
                        If (aoProperty.Name.Length > 0) Then
                            lyBytes = moASCIIEncoder.GetBytes(aoProperty.Name)
                            aoBinaryWriter.Write(lyBytes)
                        End If
                    Else
                        aoBinaryWriter.Write(0)
                    End If
                    aoBinaryWriter.Write(loProp.GetValue)

                Case eDataType.DTByteArray
                    loPropArray = DirectCast(aoProperty, TGByteArray)
                    liLength = loPropArray.Length
                    aoBinaryWriter.Write(aoProperty.ID)
                    aoBinaryWriter.Write(ciDEFAULT_OPCODE)
                    ' For arrays the count field holds the element count, not a byte count.
                    aoBinaryWriter.Write(liLength)
                    aoBinaryWriter.Write(1)
                    If (aoProperty.ID > ciFIRST_FIXED_BYTE_VALUE_ID) Then
                        aoBinaryWriter.Write(aoProperty.Name.Length)
                        If (aoProperty.Name.Length > 0) Then
                            lyBytes = moASCIIEncoder.GetBytes(aoProperty.Name)
                            aoBinaryWriter.Write(lyBytes)
                        End If
                    Else
                        aoBinaryWriter.Write(0)
                    End If
                    ' An empty byte array still writes one zero byte, so the payload is never
                    ' empty even though the count reads 0.
                    If (liLength > 0) Then
                        aoBinaryWriter.Write(loPropArray.GetValues)
                    Else
                        aoBinaryWriter.Write(CByte(0))
                    End If

                Case eDataType.DTDoubleArray
                    loDblPAArray = DirectCast(aoProperty, TGDoubleArray)
                    liLength = loDblPAArray.Length
                    aoBinaryWriter.Write(aoProperty.ID)
                    aoBinaryWriter.Write(ciDOUBLE_OPCODE)
                    aoBinaryWriter.Write(liLength)
                    aoBinaryWriter.Write(1)
                    If (aoProperty.ID > ciFIRST_FIXED_BYTE_VALUE_ID) Then
                        aoBinaryWriter.Write(aoProperty.Name.Length)
                        If (aoProperty.Name.Length > 0) Then
                            lyBytes = moASCIIEncoder.GetBytes(aoProperty.Name)
                            aoBinaryWriter.Write(lyBytes)
                        End If
                    Else
                        aoBinaryWriter.Write(0)
                    End If
                    If liLength > 0 Then
                        ' Element bytes go straight to the underlying stream, after the header
                        ' that was written through the writer.
                        loDblPAArray.CopyTo(aoBinaryWriter.BaseStream)
                    Else
                        ' An empty array writes one 8-byte zero as its payload.
                        aoBinaryWriter.Write(New Double)
                    End If

                Case eDataType.DTInt32, eDataType.DTInheritedInt32
                    loIntProp = DirectCast(aoProperty, TGInt32)
                    aoBinaryWriter.Write(aoProperty.ID)
                    aoBinaryWriter.Write(ciINTEGER_OPCODE)
                    aoBinaryWriter.Write(-1)
                    aoBinaryWriter.Write(1)
                    If (aoProperty.ID > ciFIRST_FIXED_BYTE_VALUE_ID) Then
                        aoBinaryWriter.Write(aoProperty.Name.Length)
                        If (aoProperty.Name.Length > 0) Then
                            lyBytes = moASCIIEncoder.GetBytes(aoProperty.Name)
                            aoBinaryWriter.Write(lyBytes)
                        End If
                    Else
                        aoBinaryWriter.Write(0)
                    End If
                    aoBinaryWriter.Write(loIntProp.GetValue)

                Case eDataType.DTInt32Array
                    loIntPropArray = DirectCast(aoProperty, TGInt32Array)
                    liLength = loIntPropArray.Length
                    aoBinaryWriter.Write(aoProperty.ID)
                    aoBinaryWriter.Write(ciINTEGER_OPCODE)
                    aoBinaryWriter.Write(liLength)
                    aoBinaryWriter.Write(1)
                    If (aoProperty.ID > ciFIRST_FIXED_BYTE_VALUE_ID) Then
                        aoBinaryWriter.Write(aoProperty.Name.Length)
                        If (aoProperty.Name.Length > 0) Then
                            lyBytes = moASCIIEncoder.GetBytes(aoProperty.Name)
                            aoBinaryWriter.Write(lyBytes)
                        End If
                    Else
                        aoBinaryWriter.Write(0)
                    End If
                    If liLength > 0 Then
                        loIntPropArray.CopyTo(aoBinaryWriter.BaseStream)
                    Else
                        ' An empty array writes one 4-byte zero integer.
                        aoBinaryWriter.Write(New Integer)
                    End If

                Case eDataType.DTSingle
                    loSnglProp = DirectCast(aoProperty, TGSingle)
                    aoBinaryWriter.Write(aoProperty.ID)
                    aoBinaryWriter.Write(ciSINGLE_OPCODE)
                    aoBinaryWriter.Write(-1)
                    aoBinaryWriter.Write(1)
                    If (aoProperty.ID > ciFIRST_FIXED_BYTE_VALUE_ID) Then
                        aoBinaryWriter.Write(aoProperty.Name.Length)
                        If (aoProperty.Name.Length > 0) Then
                            lyBytes = moASCIIEncoder.GetBytes(aoProperty.Name)
                            aoBinaryWriter.Write(lyBytes)
                        End If
                    Else
                        aoBinaryWriter.Write(0)
                    End If
                    aoBinaryWriter.Write(loSnglProp.GetValue)

                Case eDataType.DTSingleArray
                    loSnglArray = DirectCast(aoProperty, TGSingleArray)
                    liLength = loSnglArray.Length
                    aoBinaryWriter.Write(aoProperty.ID)
                    aoBinaryWriter.Write(ciSINGLE_OPCODE)
                    aoBinaryWriter.Write(liLength)
                    aoBinaryWriter.Write(1)
                    If (aoProperty.ID > ciFIRST_FIXED_BYTE_VALUE_ID) Then
                        aoBinaryWriter.Write(aoProperty.Name.Length)
                        If (aoProperty.Name.Length > 0) Then
                            lyBytes = moASCIIEncoder.GetBytes(aoProperty.Name)
                            aoBinaryWriter.Write(lyBytes)
                        End If
                    Else
                        aoBinaryWriter.Write(0)
                    End If
                    If liLength > 0 Then
                        loSnglArray.CopyTo(aoBinaryWriter.BaseStream)
                    Else
                        ' An empty array writes one 4-byte zero single.
                        aoBinaryWriter.Write(New Single)
                    End If

                Case eDataType.DTString
                    loStrProp = DirectCast(aoProperty, TGString)
                    aoBinaryWriter.Write(aoProperty.ID)
                    aoBinaryWriter.Write(ciSTRING_OPCODE)
                    aoBinaryWriter.Write(-1)
                    ' The fourth field is the value's character count, which equals its ASCII byte
                    ' count.
                    aoBinaryWriter.Write(loStrProp.GetValue.Length)
                    If (aoProperty.ID > ciFIRST_FIXED_BYTE_VALUE_ID) Then
                        aoBinaryWriter.Write(aoProperty.Name.Length)
                        If (aoProperty.Name.Length > 0) Then
                            lyBytes = moASCIIEncoder.GetBytes(aoProperty.Name)
                            aoBinaryWriter.Write(lyBytes)
                        End If
                    Else
                        aoBinaryWriter.Write(0)
                    End If
                    lyBytes = moASCIIEncoder.GetBytes(loStrProp.GetValue)
                    aoBinaryWriter.Write(lyBytes)

                ' Elements are joined with a tab. For example, {"ab","c"} is written with count 2
                ' and text length 4. An empty array writes a single space, giving count 0 and text
                ' length 1.
                Case eDataType.DTStringArray
                    loStrArray = DirectCast(aoProperty, TGStringArray)
                    liLength = loStrArray.Length
                    Dim lsArray As String
                    aoBinaryWriter.Write(aoProperty.ID)
                    aoBinaryWriter.Write(ciSTRING_OPCODE)
                    aoBinaryWriter.Write(liLength)
                    If liLength > 0 Then
                        lsArray = String.Join(ControlChars.Tab, loStrArray.GetValues())
                    Else
                        lsArray = " "
                    End If
                    ' The joined text's length goes in the fourth field, so the reader knows how
                    ' many payload bytes follow.
                    aoBinaryWriter.Write(lsArray.Length)
                    If (aoProperty.ID > ciFIRST_FIXED_BYTE_VALUE_ID) Then
                        aoBinaryWriter.Write(aoProperty.Name.Length)
                        If (aoProperty.Name.Length > 0) Then
                            lyBytes = moASCIIEncoder.GetBytes(aoProperty.Name)
                            aoBinaryWriter.Write(lyBytes)
                        End If
                    Else
                        aoBinaryWriter.Write(0)
                    End If
                    lyBytes = moASCIIEncoder.GetBytes(lsArray)
                    ' Raw bytes with no prefix; their length was already given in the fourth
                    ' field.
                    aoBinaryWriter.Write(lyBytes)
            End Select
        End Sub

    End Class

End Namespace

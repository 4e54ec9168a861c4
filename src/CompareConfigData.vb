' Serializable data holders for comparing the configuration of one key, a shop or a computer,
' against other keys. Each compared item has a main record and a list of records for the other
' keys, each flagged with IsSameValue. DataField_Data pairs carry columns of the shop or computer
' table, and PropertyValue_Data pairs carry program property values. CompareShopConfig_Data and
' CompareComputerConfig_Data gather both kinds into one result. Factory functions fill every field
' in one call, and constructors create nested objects and lists so callers can add to them at
' once.
Imports POSMySQL
Imports POSMySQL.ManageData
#Region "Shop/Computer"
''' <summary>
''' One property value for one key, held in three slots (integer, text and date); nothing here
''' records which slot is meaningful.
''' </summary>
<Serializable()> Public Class PropertyValue_Data
    Public ProgramTypeID As Integer
    Public PropertyID As Integer
    Public PropertyName As String
    Public KeyID As Integer
    Public KeyCode As String
    Public KeyName As String
    Public PropertyValue As Integer
    Public PropertyTextValue As String
    Public PropertyDateValue As DateTime
    ''' <summary>
    ''' Builds a record in a single call; value goes to PropertyValue, textValue to
    ''' PropertyTextValue and dateValue to PropertyDateValue.
    ''' </summary>
    Public Shared Function NewPropertyValue(ByVal programTypeID As Integer, ByVal propertyID As Integer, ByVal propertyName As String, ByVal keyID As Integer, ByVal keyCode As String, ByVal keyName As String, ByVal value As Integer, ByVal textValue As String, ByVal dateValue As DateTime) As PropertyValue_Data
        Dim newValue As New PropertyValue_Data
        With newValue
            .ProgramTypeID = programTypeID
            .PropertyID = propertyID
            .PropertyName = propertyName
            .KeyID = keyID
            .KeyCode = keyCode
            .KeyName = keyName
            .PropertyValue = value
            .PropertyTextValue = textValue
            .PropertyDateValue = dateValue
        End With
        Return newValue
    End Function
End Class
''' <summary>
''' One other key's value for a property, with IsSameValue as set by the comparison.
''' </summary>
<Serializable()> Public Class CompareToPropertyValue_Data
    Public PropertyValue As PropertyValue_Data
    Public IsSameValue As Boolean

    ''' <summary>
    ''' Creates an empty PropertyValue so a default-constructed instance never holds Nothing in that
    ''' field.
    ''' </summary>
    Public Sub New()
        PropertyValue = New PropertyValue_Data
    End Sub
    ''' <summary>
    ''' Builds the inner record through NewPropertyValue and then sets the flag, so both factories
    ''' take the same nine values in the same order.
    ''' </summary>
    Public Shared Function NewComparePropertyValue(ByVal programTypeID As Integer, ByVal propertyID As Integer, ByVal propertyName As String, ByVal keyID As Integer, ByVal keyCode As String, ByVal keyName As String, ByVal value As Integer, ByVal textValue As String, ByVal dateValue As DateTime, ByVal isSameValue As Boolean) As CompareToPropertyValue_Data
        Dim newValue As New CompareToPropertyValue_Data
        With newValue
            .PropertyValue = PropertyValue_Data.NewPropertyValue(programTypeID, propertyID, propertyName, keyID, keyCode, keyName, value, textValue, dateValue)
            .IsSameValue = isSameValue
        End With
        Return newValue
    End Function
End Class
''' <summary>
''' The main key's value of one property plus one entry per compared key; the list starts empty, not
''' Nothing.
''' </summary>
<Serializable()> Public Class CompareProperty_Data
    Public MainPropertyData As PropertyValue_Data
    Public ComparePropertyList As List(Of CompareToPropertyValue_Data)
    Public Sub New()
        MainPropertyData = New PropertyValue_Data
        ComparePropertyList = New List(Of CompareToPropertyValue_Data)
    End Sub
End Class
''' <summary>
''' One column value of a shop or computer row: DisplayFieldName is the caption, FieldInDBName the
''' database column, and FieldDataType tags the kind of value.
''' </summary>
<Serializable()> Public Class DataField_Data
    Public DisplayFieldName As String
    Public FieldInDBName As String
    Public KeyID As Integer
    Public KeyCode As String
    Public KeyName As String
    ''' <summary>
    ''' Decimal, so one field can hold values tagged DataType_Integer as well as DataType_Decimal.
    ''' </summary>
    Public Value As Decimal
    Public TextValue As String
    Public DateValue As DateTime
    Public FieldDataType As FieldType
    Enum FieldType
        DataType_Integer
        DataType_Decimal
        DataType_Text
        DataType_Date
    End Enum

    Public Shared Function NewDataField(ByVal displayName As String, ByVal fieldInDBName As String, ByVal keyID As Integer, ByVal keyCode As String, ByVal keyName As String, ByVal value As Decimal, ByVal textValue As String, ByVal dateValue As DateTime, ByVal fieldDataType As FieldType) As DataField_Data
        Dim newValue As New DataField_Data
        With newValue
            .DisplayFieldName = displayName
            .FieldInDBName = fieldInDBName
            .KeyID = keyID
            .KeyCode = keyCode
            .KeyName = keyName
            .Value = value
            .TextValue = textValue
            .DateValue = dateValue
            .FieldDataType = fieldDataType
        End With
        Return newValue
    End Function
End Class
''' <summary>
''' One other key's value of a column, with the IsSameValue flag set by the comparison.
''' </summary>
<Serializable()> Public Class CompareToDataFiled_Data
    Public DataField As DataField_Data
    Public IsSameValue As Boolean
    Public Sub New()
        DataField = New DataField_Data
    End Sub
    ''' <summary>
    ''' Builds the inner DataField_Data through NewDataField, so its argument order matches that
    ''' factory's, with the flag last.
    ''' </summary>
    Public Shared Function NewCompareFieldValue(ByVal displayName As String, ByVal fieldInDBName As String, ByVal keyID As Integer, ByVal keyCode As String, ByVal keyName As String, ByVal value As Decimal, ByVal textValue As String, ByVal dateValue As DateTime, ByVal fieldDataType As DataField_Data.FieldType, ByVal isSameValue As Boolean) As CompareToDataFiled_Data
        Dim newValue As New CompareToDataFiled_Data
        With newValue
            .DataField = DataField_Data.NewDataField(displayName, fieldInDBName, keyID, keyCode, keyName, value, textValue, dateValue, fieldDataType)
            .IsSameValue = isSameValue
        End With
        Return newValue
    End Function
End Class
''' <summary>
''' The main key's value of one column plus one entry per compared key; both members are created
''' here, so neither is Nothing.
''' </summary>
<Serializable()> Public Class CompareDataField_Data
    Public MainFieldData As DataField_Data
    Public CompareFieldList As List(Of CompareToDataFiled_Data)

    Public Sub New()
        MainFieldData = New DataField_Data
        CompareFieldList = New List(Of CompareToDataFiled_Data)
    End Sub
End Class

#End Region
#Region "CompareShopConfig_Data"
''' <summary>
''' Result of a shop comparison: one CompareDataField_Data per compared product level column and one
''' CompareProperty_Data per additional property.
''' </summary>
<Serializable()> Public Class CompareShopConfig_Data
    Public CompareShopDataFiledList As List(Of CompareDataField_Data)
    Public CompareShopAdditionalPropertyList As List(Of CompareProperty_Data)

    Public Sub New()
        CompareShopDataFiledList = New List(Of CompareDataField_Data)
        CompareShopAdditionalPropertyList = New List(Of CompareProperty_Data)
    End Sub
End Class
#End Region
#Region "CompareComputerConfig_Data"
''' <summary>
''' Result of a computer comparison, shaped like CompareShopConfig_Data but filled from the computer
''' table and computer-keyed properties.
''' </summary>
<Serializable()> Public Class CompareComputerConfig_Data
    Public CompareComputerDataFiledList As List(Of CompareDataField_Data)
    Public CompareComputerAdditionalPropertyList As List(Of CompareProperty_Data)
    Public Sub New()
        CompareComputerDataFiledList = New List(Of CompareDataField_Data)
        CompareComputerAdditionalPropertyList = New List(Of CompareProperty_Data)
    End Sub
End Class
#End Region
''' <summary>
''' The key type of a comparison, as ProgramProperty.KeyTypeID stores it: 2 for shops
''' (ProductLevel), 3 for computers (ComputerName).
''' </summary>
Public Enum CompareConfigBy
    CompareByShop = 2
    CompareByComputer = 3
End Enum

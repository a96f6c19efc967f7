' Maps a type name to a DbType through a dictionary that a subclass supplies and that is built on
' first lookup. Names not in the map give DbType.Object. The system subclass keys the map by CLR
' type names, so a plain value type and its nullable form resolve to the same DbType.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Collections.Generic
Imports System.Data

Namespace Galtario.Data

Public MustInherit Class DbTypeHelper
  ''' <summary>
  ''' Stays Nothing until the first GetDbType call fills it from GetTypeMap; later calls on the same
  ''' instance reuse it.
  ''' </summary>
  Private TypeMap As Dictionary(Of String, DbType)

  Protected Sub New()
  End Sub

  Protected MustOverride Function GetTypeMap() As Dictionary(Of String, DbType)

  Public Function GetDbType(typeName As String) As DbType
    If TypeMap Is Nothing Then TypeMap = GetTypeMap()
    Dim dbType As DbType = DbType.Object
    ' Keys are matched with the dictionary's default case-sensitive comparer. For example,
    ' "System.Int32" gives DbType.Int32, but "system.int32" or "System.Object" fall through to
    ' DbType.Object.
    If TypeMap.TryGetValue(typeName, dbType) Then
      Return dbType
    End If
    Return DbType.Object
  End Function
End Class

Public Class DbTypeHelperSystem
  Inherits DbTypeHelper

  Public Sub New()
  End Sub

  Protected Overrides Function GetTypeMap() As Dictionary(Of String, DbType)
    ' Type.ToString returns the full type name, so keys look like "System.Int32", "System.Byte[]"
    ' for Byte(), and "System.Nullable`1[System.Int32]" for Integer?.
    Return New Dictionary(Of String, DbType) From {
      {GetType(Byte).ToString, DbType.Byte},
      {GetType(SByte).ToString, DbType.SByte},
      {GetType(Short).ToString, DbType.Int16},
      {GetType(UShort).ToString, DbType.UInt16},
      {GetType(Integer).ToString, DbType.Int32},
      {GetType(UInteger).ToString, DbType.UInt32},
      {GetType(Long).ToString, DbType.Int64},
      {GetType(ULong).ToString, DbType.UInt64},
      {GetType(Single).ToString, DbType.Single},
      {GetType(Double).ToString, DbType.Double},
      {GetType(Decimal).ToString, DbType.Decimal},
      {GetType(Boolean).ToString, DbType.Boolean},
      {GetType(String).ToString, DbType.String},
      {GetType(Char).ToString, DbType.StringFixedLength},
      {GetType(Guid).ToString, DbType.Guid},
      {GetType(DateTime).ToString, DbType.DateTime},
      {GetType(DateTimeOffset).ToString, DbType.DateTimeOffset},
      {GetType(TimeSpan).ToString, DbType.Time},
      {GetType(Byte()).ToString, DbType.Binary},
      {GetType(Byte?).ToString, DbType.Byte},
      {GetType(SByte?).ToString, DbType.SByte},
      {GetType(Short?).ToString, DbType.Int16},
      {GetType(UShort?).ToString, DbType.UInt16},
      {GetType(Integer?).ToString, DbType.Int32},
      {GetType(UInteger?).ToString, DbType.UInt32},
      {GetType(Long?).ToString, DbType.Int64},
      {GetType(ULong?).ToString, DbType.UInt64},
      {GetType(Single?).ToString, DbType.Single},
      {GetType(Double?).ToString, DbType.Double},
      {GetType(Decimal?).ToString, DbType.Decimal},
      {GetType(Boolean?).ToString, DbType.Boolean},
      {GetType(Char?).ToString, DbType.StringFixedLength},
      {GetType(Guid?).ToString, DbType.Guid},
      {GetType(DateTime?).ToString, DbType.DateTime},
      {GetType(DateTimeOffset?).ToString, DbType.DateTimeOffset},
      {GetType(TimeSpan?).ToString, DbType.Time}}
  End Function


End Class


End Namespace

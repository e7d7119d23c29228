' Stand-in for the maker's MyExtensionsTools and MyEnumTools libraries: the ROC (Minguo)
' date conversions that the pages call.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports MyEnumTools.EnumDate

Namespace MyEnumTools
    Public Class EnumDate
        Public Enum DateSplitSymbol
            ''' <summary>The current culture's date separator.</summary>
            current
        End Enum
    End Class
End Namespace

Namespace MyExtensionsTools
    Public Module ExtenDate
        ''' <summary>2026-12-16 gives 115/12/16, with the separator that parSymbol names.</summary>
        <Extension>
        Public Function ToMyChineseDate(parDate As Date, parSymbol As DateSplitSymbol) As String
            Dim sep As String = CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
            Return (parDate.Year - 1911) & sep & parDate.ToString("MM") & sep & parDate.ToString("dd")
        End Function

        ''' <summary>115/12/16 gives 2026/12/16; an empty or unreadable date gives "".</summary>
        <Extension>
        Public Function ToMyWesternDate(parRocDate As String) As String
            Try
                Dim parts As String() = Text.RegularExpressions.Regex.Split(parRocDate.Trim(), "\D+")
                Return New Date(CInt(parts(0)) + 1911, CInt(parts(1)), CInt(parts(2))).ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return ""
            End Try
        End Function
    End Module
End Namespace

' Reads and writes INI-style files. OpenFile parses a file line by line into INISection objects,
' each holding INIValue name/value pairs, and SaveFile writes that structure back in the same
' shape. ReadValue and WriteValue work only on the sections in memory, and WriteValue creates a
' missing section, so changes reach disk only through SaveFile.
Option Compare Text
Option Infer On
Option Strict On

Imports Obvono.Interfaces

Namespace Utils.Parser


Class INIFile
    Public Sections As New INISectionList


#Region " Function "


    ''' <summary>
    ''' Reads the whole file into Sections before returning.
    ''' </summary>
    Public Shared Function OpenFile(ByVal theFilename As String) As INIFile
        Dim Result As New INIFile
        Result.ParseStream(theFilename)
        Return Result
    End Function


    ''' <summary>
    ''' Returns defaultValue when either the section or the key is not found.
    ''' </summary>
    Public Function ReadValue(ByVal theSection As String, ByVal valueName As String, Optional ByVal defaultValue As String = "") As String
        Dim Section As INISection, Value As INIValue
        Dim Result As String = defaultValue
        Section = Me.Sections(theSection)
        If ObvonoGlobal.Assigned(Section) Then
            Value = Section.Values(valueName)
            If ObvonoGlobal.Assigned(Value) Then Result = Value.Value
        End If
        Return Result
    End Function


    ''' <summary>
    ''' A missing section is appended to Sections; ModifyValue then creates or replaces the key.
    ''' </summary>
    Public Sub WriteValue(ByVal theSection As String, ByVal valueName As String, ByVal newValue As String)
        Dim Section As INISection
        Section = Me.Sections(theSection)
        If Not ObvonoGlobal.Assigned(Section) Then
            Section = New INISection
            Section.Name = theSection
            Me.Sections.AddItem(Section, -1)
        End If
        Section.ModifyValue(valueName, newValue)
    End Sub


    ''' <summary>
    ''' Writes each section header, then its "key=value" lines, in the order ParseStream reads them.
    ''' </summary>
    Public Sub SaveFile(ByVal theFilename As String)
        Dim fHandle As Integer = FreeFile()
        ' OpenMode.Output replaces any existing content of the file.
        FileOpen(fHandle, theFilename, OpenMode.Output)
        For Each Section As INISection In Me.Sections
            PrintLine(fHandle, "[" & Section.Name & "]")
            For Each Value As INIValue In Section.Values
                PrintLine(fHandle, Value.Name & "=" & Value.Value)
            Next
        Next
        FileClose(fHandle)
    End Sub


#End Region

    ''' <summary>
    ''' Names and values are not trimmed: " a = b" gives the name " a " and the value " b".
    ''' </summary>
    Private Sub ParseStream(ByVal theFilename As String)
        Dim Pos As Integer, Line As String, Section As INISection
        Dim fHandle As Integer = FreeFile()

        FileOpen(fHandle, theFilename, OpenMode.Input)
        While Not EOF(fHandle)
            Line = LineInput(fHandle)
            ' A header is a line that starts with "[" and ends with "]"; each header adds a new
            ' section, even when its name repeats.
            If Left(Line, 1) = "[" And Right(Line, 1) = "]" Then
                Section = New INISection
                Section.Name = Line.Substring(1, Line.Length - 2)
                Me.Sections.AddItem(Section, -1)
            Else
                ' Splits at the first "=": for "a=b=c", Pos is 1, the name is "a" and Right takes
                ' 5-1-1 = 3 characters, "b=c". Key lines go to the most recent section; lines
                ' without "=" are skipped.
                Pos = Line.IndexOf("=")
                If Pos > -1 AndAlso ObvonoGlobal.Assigned(Section) Then
                    Section.ModifyValue(Left(Line, Pos), Right(Line, Line.Length - Pos - 1))
                End If
            End If
        End While
        FileClose(fHandle)
    End Sub


End Class


Class INISection

    Inherits ObjListItemBase


    Public Values As New INIValueList


    ''' <summary>
    ''' Finds the key by name and overwrites its value, or appends a new INIValue, so a key repeated
    ''' in a file keeps its last value.
    ''' </summary>
    Public Sub ModifyValue(ByVal theName As String, ByVal theValue As String)
        Dim Value As INIValue
        Value = Me.Values(theName)
        If Not ObvonoGlobal.Assigned(Value) Then
            Value = New INIValue
            Value.Name = theName
            Me.Values.AddItem(Value, -1)
        End If
        Value.Value = theValue
    End Sub


    Public Function ReadValue(ByVal theName As String, Optional ByVal defaultValue As String = "") As String
        Dim Value As INIValue
        Dim Result As String = defaultValue
        Value = Me.Values(theName)
        If ObvonoGlobal.Assigned(Value) Then Result = Value.Value
        Return Result
    End Function


End Class


Class INISectionList

    Inherits ObjBaseList


    Public Sub New()
        MyBase.New(False, False, False)
    End Sub


    Default Public Shadows Property Item(ByVal index As Integer) As INISection
        Get
            Return CType(MyBase.Item(index), INISection)
        End Get
        Set(ByVal value As INISection)
            MyBase.Item(index) = value
        End Set
    End Property


    Default Public Shadows Property Item(ByVal itemName As String) As INISection
        Get
            Return CType(MyBase.Item(itemName), INISection)
        End Get
        Set(ByVal value As INISection)
            MyBase.Item(itemName) = value
        End Set
    End Property


End Class


Class INIValue

    Inherits ObjListItemBase


    Public Value As String


End Class


Class INIValueList

    Inherits ObjBaseList


    Public Sub New()
        MyBase.New(False, False, False)
    End Sub


    Default Public Shadows Property Item(ByVal index As Integer) As INIValue
        Get
            Return CType(MyBase.Item(index), INIValue)
        End Get
        Set(ByVal value As INIValue)
            MyBase.Item(index) = value
        End Set
    End Property


    Default Public Shadows Property Item(ByVal itemName As String) As INIValue
        Get
            Return CType(MyBase.Item(itemName), INIValue)
        End Get
        Set(ByVal value As INIValue)
            MyBase.Item(itemName) = value
        End Set
    End Property


End Class
End Namespace

Option Infer On
Option Strict On

Imports Obvono.Interfaces
Imports System
Imports System.Collections
Imports System.Reflection

Namespace Utils.Reflection


Module TypeEvaluation

    ''' <summary>
    ''' Findet alle ableitungen eines Types in einer Assembly.
    ''' </summary>
    ''' <param name="baseType">Die Basistype.</param>
    ''' <param name="searchInAssembly">[optional] Die Assembly, die durchsucht werden soll. Wenn dieser Parameter nicht übergeben wurde, wird die <see cref="Assembly"/> des <paramref>baseType</paramref> verwendet.</param>
    ''' <returns>Eine <see cref="ArrayList"/>, beinhaltend die Types.</returns>
    Public Function AllDerivedTypes(ByVal baseType As System.Type, Optional ByVal searchInAssembly As Assembly = Nothing) As ArrayList
        Dim Result As New ArrayList
        Dim theAssembly As [Assembly] = If(ObvonoGlobal.Assigned(searchInAssembly), searchInAssembly, baseType.Assembly)

        ' GetTypes runs before the first item is read. If it throws, for example with
        ' ReflectionTypeLoadException, the list comes back empty.
        Try
            For Each aType As Type In theAssembly.GetTypes
                ' IsSubclassOf excludes baseType itself and does not match interfaces it
                ' implements. Abstract types are skipped, and only one assembly is searched.
                If aType.IsSubclassOf(baseType) AndAlso Not aType.IsAbstract Then
                    Result.Add(aType)
                End If
            Next
        Catch ex As Exception

        End Try

        Return Result
    End Function


    ''' <summary>
    ''' Findet alle ableitungen eines Types in einer Assembly und erstellt automatisch Instanzen dieser.
    ''' </summary>
    ''' <param name="baseType">Der Type, nach dem gesucht werden soll.</param>
    ''' <param name="searchInAssembly">[optional] Die Assembly, die durchsucht werden soll. Wenn dieser Parameter nicht übergeben wurde, wird die <see cref="Assembly"/> des <paramref>baseType</paramref> verwendet.</param>
    ''' <returns>Eine <see cref="ArrayList"/>, beinhaltend die Instanzen.</returns>
    Public Function AllDerivedInstances(ByVal baseType As Type, Optional ByVal searchInAssembly As Assembly = Nothing, Optional ByVal throwException As Boolean = False) As ArrayList
        Dim Result As New ArrayList
        Dim DerivedTypes As ArrayList = AllDerivedTypes(baseType, searchInAssembly)

        For i As Integer = 0 To DerivedTypes.Count - 1
            Try
                ' Only public parameterless constructors are used. For a type without one,
                ' GetConstructor returns Nothing and Invoke fails, so the type is left out unless
                ' throwException is set. The results follow the order of AllDerivedTypes.
                Result.Add(CType(DerivedTypes.Item(i), System.Type).GetConstructor(Type.EmptyTypes).Invoke(Nothing))
            Catch e As Exception
                If throwException Then Throw e
            End Try
        Next


        Return Result
    End Function


End Module
End Namespace

Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Obvono.Utils.Parser
Imports Obvono.Utils.Reflection

''' <summary>
''' Derives from ObjListItemBase inside the test assembly only, to show which assemblies
''' AllDerivedTypes searches.
''' </summary>
Friend Class LocalItem
    Inherits ObjListItemBase
End Class

Public Class ReflectionTests

    <Fact>
    Public Sub G9_DerivedTypesAndTheirInstances()
        Dim types As ArrayList = TypeEvaluation.AllDerivedTypes(GetType(ObjListItemBase))
        Assert.Contains(GetType(NamedString), types.Cast(Of Type))
        Assert.Contains(GetType(HtmlSuperElement), types.Cast(Of Type))
        Assert.DoesNotContain(GetType(ObjListItemBase), types.Cast(Of Type))
        ' Without an assembly the test assembly is not searched; given its assembly, LocalItem is
        ' the only derived type found.
        Assert.DoesNotContain(GetType(LocalItem), types.Cast(Of Type))
        Assert.Equal({GetType(LocalItem)}, TypeEvaluation.AllDerivedTypes(GetType(ObjListItemBase), GetType(LocalItem).Assembly).Cast(Of Type))

        Dim instances As ArrayList = TypeEvaluation.AllDerivedInstances(GetType(ObjBaseList))
        Assert.Contains(GetType(INISectionList), instances.Cast(Of Object).Select(Function(instance) instance.GetType()))
        Assert.DoesNotContain(GetType(ColorPaletteGenerator), instances.Cast(Of Object).Select(Function(instance) instance.GetType()))
        ' Instances come for only some of the derived types, so there are fewer instances than
        ' types; with True as third argument the call throws.
        Assert.True(instances.Count < TypeEvaluation.AllDerivedTypes(GetType(ObjBaseList)).Count)
        Assert.ThrowsAny(Of Exception)(Sub() TypeEvaluation.AllDerivedInstances(GetType(ObjBaseList), Nothing, True))
    End Sub

    ''' <summary>
    ''' NoInlining keeps this frame on the stack, so GetCallerMethod, one frame lower, reports the
    ''' test method that called here; the test is marked the same way so its own frame stays too.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Function WhoCalledMe() As MethodBase
        Return CodeAnalyse.GetCallerMethod()
    End Function

    <Fact>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub G9_GetCallerMethodNamesTheCallersCaller()
        Assert.Equal(NameOf(G9_GetCallerMethodNamesTheCallersCaller), WhoCalledMe().Name)
    End Sub

End Class

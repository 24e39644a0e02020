Imports Xunit

Public Class CollectionTests
    <Fact>
    Public Sub VB6ArrayKeepsItsBounds()
        ' The bounds are 1 to 3, so index 0 is below the lower bound. RedimPreserve6 widens the
        ' array to 1..5 and keeps element 3. ToArray then gives a zero-based array of five, so the
        ' 30 moves from index 3 to .NET index 2.
        Dim a As New VB6Array(Of Integer)(1, 3)
        a(3) = 30
        RedimPreserve6(a, 1, 5)
        Assert.Equal(30, a(3))
        Assert.Equal({1, 5}, {LBound6(a), UBound6(a)})
        Assert.Equal({0, 0, 30, 0, 0}, a.ToArray())
        Dim grid As New VB6Array(Of String)(1, 2, 0, 1)
        grid(2, 1) = "x"
        Assert.Equal("x", grid(2, 1))
        ' VB6ArrayNew fills each slot with a new Widget, so widgets(2) can be used without being
        ' assigned first. Compare the Redim6 of Widget() in the next test, where the slots stay
        ' Nothing.
        Dim widgets As New VB6ArrayNew(Of Widget)(1, 2)
        Assert.Equal("widget", widgets(2).Name)
        ' Both an index below LBound and a dimension number of 0 raise error 9.
        Assert.Equal(9, RaisedError(Function() a(0)))
        Assert.Equal(9, RaisedError(Function() UBound6(a, 0)))
        Assert.True(IsArray6(a))
        ' ToArray rebases every dimension to zero. Element (-1, 1), the first of each range,
        ' therefore lands at (0, 0).
        Dim shifted As New VB6Array(Of String)(-1, 1, 1, 4)
        shifted(-1, 1) = "first"
        Assert.Equal("first", DirectCast(shifted.ToArray(), String(,))(0, 0))
        ' CVarArray6 keeps element order and drops the custom bounds: elements 2..4 come back as a
        ' three-item VB6Variant array.
        Dim counted As New VB6Array(Of Integer)(2, 4)
        counted(2) = 1 : counted(3) = 2 : counted(4) = 3
        Assert.Equal({1, 2, 3}, DirectCast(CVarArray6(counted), VB6Variant()).Select(Function(v) CInt(v)))
        ' An array created with no bounds can take ReDimPreserve directly. A second ReDimPreserve
        ' then keeps the value at index 2.
        Dim grown As New VB6Array(Of Integer)()
        grown.ReDimPreserve(1, 2)
        grown(2) = 5
        grown.ReDimPreserve(1, 3)
        Assert.Equal({0, 5, 0}, grown.ToArray())
    End Sub

    <Fact>
    Public Sub ArrayHelpersResizeDotNetArrays()
        Dim numbers As Integer() = Nothing
        ' Redim6 allocates the Nothing array as 0..2, three elements. RedimPreserve6 to 0..4 keeps
        ' the 7 at index 2 and zero-fills indexes 3 and 4.
        Redim6(numbers, 0, 2)
        numbers(2) = 7
        RedimPreserve6(numbers, 0, 4)
        Assert.Equal({0, 0, 7, 0, 0}, numbers)
        ' The 2x3 input becomes 3x2. Transposed (2, 1) is original (1, 2), which holds 6.
        Assert.Equal(6, TransposeArray6(New Integer(,) {{1, 2, 3}, {4, 5, 6}})(2, 1))
        Assert.Equal({1, 2}, CloneArray6(New Integer() {1, 2}))
        ' LBound6 on a value that is not an array raises 13, not 9.
        Assert.Equal(13, RaisedError(Function() LBound6(5)))
        Assert.Equal(New String() {Nothing, Nothing}, CreateArray6(Of String)(0, 1))
        Dim items As Widget() = Nothing
        Redim6(items, 0, 1)
        Assert.Null(items(1))
    End Sub

    <Fact>
    Public Sub CollectionFindsItemsByKeyAfterInserts()
        Dim col As New VB6Collection
        col.Add("x", "k1")
        col.Add("y", "k2")
        col.Add("z", "k0", 1)
        Assert.Equal("z", col("k0"))
        Assert.Equal("x", col("K1"))
        Assert.Equal("y", col("k2"))
        col.Add("w", , , 1)
        Assert.Equal({"z", "w", "x", "y"}, col.Cast(Of String)())
        col.Remove("k0")
        Assert.Equal("y", col("k2"))
        ' A duplicate key raises 457. Index 9 beyond the count raises 9. An unknown key raises 5,
        ' as does a before-position of 0 or one past the count. The failed add of "u" leaves no k8
        ' key behind.
        Assert.Equal(457, RaisedError(Sub() col.Add("q", "k1")))
        Assert.Equal(9, RaisedError(Function() col(9)))
        Assert.Equal(5, RaisedError(Function() col("nope")))
        Assert.Equal(5, RaisedError(Sub() col.Add("v", "k9", 0)))
        col.Add("v", "k9")
        Assert.Equal(5, RaisedError(Sub() col.Add("u", "k8", 9)))
        Assert.Equal(5, RaisedError(Function() col("k8")))
        ' A boxed Short passed as Object is taken as a position, not a key, so Remove deletes "a"
        ' and "b" becomes item 1.
        Dim runtime As New VB6Var.Collection
        runtime.Add("a") : runtime.Add("b")
        Dim position As Object = 1S
        runtime.Remove(position)
        Assert.Equal("b", CStr(runtime.Item(1)))
    End Sub

    <Fact>
    Public Sub DictionaryFollowsScriptingRules()
        ' The default compare is binary, so "a" does not match "A". Numeric keys match across
        ' types, so 2.0 finds the key 2. Keys come back in insertion order.
        Dim d As Object = CreateObject6("Scripting.Dictionary")
        d.Add("A", 1)
        d.Add(2, "two")
        Assert.False(d.Exists("a"))
        Assert.Equal("two", d(2.0))
        Assert.Equal({"A", 2}, d.Keys)
        ' CompareMode can't change while the dictionary holds items (error 5); after RemoveAll the
        ' same assignment succeeds. Removing an absent key raises 32811.
        Assert.Equal(5, RaisedError(Sub() d.CompareMode = Scripting.CompareMethod.TextCompare))
        Assert.Equal(32811, RaisedError(Sub() d.Remove("zz")))
        ' Key renames an entry and keeps its value. Renaming onto an existing key raises 457.
        ' After Remove(2), new keys are appended, giving B, c, d.
        d.Key("A") = "B"
        Assert.Equal(1, d("B"))
        Assert.Equal(457, RaisedError(Sub() d.Key("B") = 2))
        Assert.True(d.Exists("B"))
        d.Add("c", 3)
        d.Remove(2)
        d.Add("d", 4)
        Assert.Equal({"B", "c", "d"}, d.Keys)
        ' Reading the absent key "n" gives a value that adds as zero, so the assignment stores 1.
        d("n") = d("n") + 1
        Assert.Equal(1, d("n"))
        d.RemoveAll()
        d.CompareMode = Scripting.CompareMethod.TextCompare
        d.Add("A", 1)
        Assert.True(d.Exists("a"))
        ' StringDictionary2 returns its keys sorted and looks them up without regard to case.
        ' StringDictionary also ignores case, and GetValue returns the given default (9) for an
        ' absent key.
        Dim sorted As New StringDictionary2(Of Integer) From {{"B", 2}, {"A", 1}}
        Assert.Equal({"A", "B"}, sorted.Keys)
        Assert.Equal(1, sorted("a"))
        Dim keyed As New StringDictionary(Of Integer) From {{"A", 1}}
        Assert.Equal({1, 9}, {keyed("a"), keyed.GetValue("b", 9)})
    End Sub
End Class

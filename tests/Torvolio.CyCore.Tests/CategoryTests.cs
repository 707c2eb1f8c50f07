using System;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Xunit;

namespace Torvolio.CyCore.Tests;

public class CategoryTests
{
    abstract class Kind<T> : BaseLine { Kind(BaseLine s) : base(s) { } }
    static string New() => Guid.NewGuid().ToString();

    /// <summary>A type registered by category name or by category object (top level, hidden, or a
    /// sub category) is found in Categories and under the category's name in CategoryDict;
    /// FindCategoryByName makes a missing category only when asked to.</summary>
    [Fact]
    public void RegisteredTypesLandInCategoriesAndCategoryDict()
    {
        string byName = New(), byObject = New(), sub = New(), fresh = New();
        Application.RegisterBaseObjectType(byName, typeof(Kind<int>), "A");
        Assert.True(Application.Categories.FindCategoryByName(byName, false).ContainsType(typeof(Kind<int>)));

        var top = new BaseObjectCategory(null, byObject);
        var child = new BaseObjectCategory(top, sub);
        Application.RegisterBaseObjectType(top, typeof(Kind<long>), "B", false);
        Application.RegisterBaseObjectType(child, typeof(Kind<byte>), "C");
        Assert.Same(child, Application.Categories.FindCategoryByName(sub, false));
        Assert.DoesNotContain(Application.Categories, c => c.Name == sub);
        Assert.True(Application.InvisibleTypes.Contains(typeof(Kind<long>)));
        Assert.Equal("A", Application.GetRegisteredBaseObjectName(typeof(Kind<int>)));
        Assert.Equal("B", ((TypeStringDictionary)Application.CategoryDict[byObject])[typeof(Kind<long>)]);
        Assert.Equal("C", Application.GetRegisteredBaseObjectName(typeof(Kind<byte>)));

        Assert.Null(Application.Categories.FindCategoryByName(fresh, false));
        BaseObjectCategory made = Application.Categories.FindCategoryByName(fresh, true);
        Assert.Same(made, Application.Categories.FindCategoryByName(fresh, false));
    }
}

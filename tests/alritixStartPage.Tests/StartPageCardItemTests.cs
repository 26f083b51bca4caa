/*
 * Checks title validity: blank padding around two letters does not make up the three characters a
 * card needs.
 */
namespace alritixStartPage.Tests;

public class StartPageCardItemTests
{
    [Fact]
    public void ACatalogueCardNeedsATitleOfThreeNonBlankCharacters()
    {
        Assert.False(new StartPageCardItem { Title = "  ab  " }.isValid());
        Assert.True(new StartPageCardItem { Title = "abc" }.isValid());
    }
}

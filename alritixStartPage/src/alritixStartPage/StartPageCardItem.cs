/*
 * Holds one card's text and links; isValid accepts the card only when its trimmed title is longer
 * than two characters.
 */
namespace alritixStartPage
{
    public class StartPageCardItem
    {
        public string Title { get; set; }
        public string Description { get; set; }
        public string ImageLink { get; set; }
        public string NavigationLink { get; set; }

        public bool isValid()
        {
            return Title.Trim().Length > 2;
        }
    }
}

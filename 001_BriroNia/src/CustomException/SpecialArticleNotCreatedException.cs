namespace BriroNia.CustomException
{
    using System;

    /// <summary>
    /// Raised when a special article could not be created.
    /// </summary>
    public class SpecialArticleNotCreatedException : Exception
    {
        public SpecialArticleNotCreatedException()
        {
        }

        public SpecialArticleNotCreatedException(string message)
        {
        }

        public SpecialArticleNotCreatedException(Exception ex)
        {
        }
    }
}

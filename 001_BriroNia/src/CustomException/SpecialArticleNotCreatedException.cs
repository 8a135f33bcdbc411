/*
 * Exception type that can carry a message or wrap another exception as its inner cause.
 */
namespace BriroNia.CustomException
{
    using System;

    public class SpecialArticleNotCreatedException : Exception
    {
        public SpecialArticleNotCreatedException()
        {
        }

        public SpecialArticleNotCreatedException(string message) : base(message)
        {
        }

        /// <summary>
        /// Reads ex.Message, so ex must not be null.
        /// </summary>
        public SpecialArticleNotCreatedException(Exception ex) : base(ex.Message, ex)
        {
        }
    }
}

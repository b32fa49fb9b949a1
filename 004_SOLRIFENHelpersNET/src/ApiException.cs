/*
 * Wraps a caught exception with an error code, and the one-argument constructor tags it General.
 */
namespace SOLRIFEN.Helpers.NET
{
    public class ApiException : System.Exception
    {
        public ApiException(System.Exception ex) : this(ApiExceptionCode.General, ex) { }
        public ApiException(ApiExceptionCode code, System.Exception ex)
        {
            // Stored here rather than passed to the base constructor, so InnerException stays
            // null.
            this.Error = ex;
            this.ErrorCode = code;
        }

        public System.Exception Error { get; private set; }

        public ApiExceptionCode ErrorCode { get; private set; }

    }
}

namespace SOLRIFEN.Helpers.NET
{
    /// <summary>
    /// Category of an ApiException: General for a failed request, Unauthorized when the server
    /// refused the application or the token.
    /// </summary>
    public enum ApiExceptionCode
    {
        General,
        Unauthorized
    }
}

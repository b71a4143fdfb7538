namespace Mimerex.AssetWebService.Tokens
{
    public interface ITokenProvider
    {
        /// <summary>Throws when the token is not valid.</summary>
        void Validate(string token);

        string Create(int personId);

        void Invalidate(string token);
    }
}

/*
 * Stores a login and password pair behind ICredentials. It can report whether both are blank,
 * reset both to null, or copy them into a new, independent instance.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    public class Credentials : ICredentials
    {
        public string Login { get; set; }

        public string Password { get; set; }

        public bool AreEmpty
        {
            get
            {
                // A login given without a password, or the reverse, does not count as empty.
                return Login.IsBlank() && Password.IsBlank();
            }
        }

        public void Clear()
        {
            Login = null;
            Password = null;
        }

        public ICredentials Copy()
        {
            return new Credentials() { Login = Login, Password = Password };
        }
    }
}

// Stand-in for the java.sql.ResultSet members 023 calls on NeqSim's database.
namespace java.sql
{
    public interface ResultSet
    {
        bool next();
        string getString(string columnLabel);
        object getClob(string columnLabel);
        void close();
    }

    public interface Connection
    {
        void close();
    }
}

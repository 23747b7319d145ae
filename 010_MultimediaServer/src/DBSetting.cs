/*
 * Holds the database settings in static fields shared across the program and joins them into one
 * SQL Server connection string. Set Provider, DataBase, UserId and Password before
 * StringaDiConnessione is first read.
 */
namespace MultimediaServer
{
	/// <summary>
	/// Summary description for DBSetting.
	/// </summary>
	public class DBSetting
	{
		private static string m_stringaConnessione = "";
		private static string m_strProvider = "";
		private static string m_strDB = "";
		private static string m_strUser="";
		private static string m_strPassword="";

		public DBSetting()
		{

		}

		public static string StringaDiConnessione{get{
														// The string is built only while the cache is still
														// empty, so setter calls made after the first read
														// have no effect.
														if(m_stringaConnessione==""){
															m_stringaConnessione ="Persist Security Info=False;server="+
																						m_strProvider+
																						";uid="+
																						m_strUser+
																						";pwd="+
																						m_strPassword+
																						"; database="+
																						m_strDB;
														}
														return m_stringaConnessione;

													}
								 }
		
		public static string Provider{set{m_strProvider = value;}}
		public static string DataBase{set{m_strDB = value;}}
		public static string UserId{set{m_strUser = value;}}
		public static string Password{set{m_strPassword = value;}}


					 
	}
}

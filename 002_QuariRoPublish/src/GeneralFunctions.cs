/*
 * Builds DataTables shaped like DataPub1Model, and publishes the first row of such a table as a
 * JSON POST on a separate thread, logging outcomes to a text file. A caller typically gets an
 * empty typed table from New_dtQuariRo, fills a row and passes it to StartPublish. StartPublish
 * stores the table in the shared static field and starts a thread that calls PublishData once. The
 * first time PublishURL is empty, PublishData fills PublishURL, Account and License from the
 * appSettings of a config file beside the assembly, and later calls reuse those statics. Failures
 * and unexpected status descriptions go through WriteToErrorLog, whose file path comes from
 * Get_LogPathAndFileName.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Net;
using System.Security;
using System.Data;
using System.Reflection;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Net.Security;
using System.Web.Script.Serialization;
using System.Threading;
using System.Xml.Linq;

namespace QuariRo.Publish
{
    public static class GeneralFunctions
    {
        #region variables
        /// <summary>
        /// Backing field for dtQuariRo. StartPublish overwrites it with each table it is given, so
        /// it holds the most recently started table, while the publishing thread works from its own
        /// argument.
        /// </summary>
        static private System.Data.DataTable m_dtQuariRo = null;
        static public System.Data.DataTable dtQuariRo { get { return m_dtQuariRo; } set { m_dtQuariRo = value; } }
        /// <summary>
        /// PublishData fills this from the config file only while it is empty. Setting it
        /// beforehand skips the config lookup, and then Account and License are not read from the
        /// file either.
        /// </summary>
        static public string PublishURL { get; set; }

        static public string Account { get; set; }

        static public string License { get; set; }
        #endregion

        #region class LogCategory
        /// <summary>
        /// Named log categories that WriteToErrorLog uses to choose the entry layout.
        /// </summary>
        public class LogCategory
        {
            /// <summary>
            /// Private, so the static properties below are the only source of instances.
            /// </summary>
            private LogCategory(string value) { Value = value; }

            public string Value { get; set; }

            /// <summary>
            /// Each getter builds a new instance on every read, so two categories can only be
            /// matched by Value, which is how WriteToErrorLog compares them.
            /// </summary>
            public static LogCategory Trace { get { return new LogCategory("Trace"); } }
            public static LogCategory Debug { get { return new LogCategory("Debug"); } }
            public static LogCategory Info { get { return new LogCategory("Info"); } }
            public static LogCategory Warning { get { return new LogCategory("Warning"); } }
            public static LogCategory Error { get { return new LogCategory("Error"); } }
            public static LogCategory StartProg { get { return new LogCategory("StartProg"); } }
            public static LogCategory EndProg { get { return new LogCategory("EndProg"); } }
            public static LogCategory Min { get { return new LogCategory("Min"); } }
        }
        #endregion

        #region New_dtQuariRo
        /// <summary>
        /// Returns an empty table whose columns match DataPub1Model's public properties by name and
        /// type, the column names PublishData reads from row 0.
        /// </summary>
        public static System.Data.DataTable New_dtQuariRo()
        {
            return CreateDataTableFields<DataPub1Model>();
        }

        //from here //https://msdn.microsoft.com/en-us/library/x9sfs1ts(v=vs.110).aspx
        //this will return a table with typed columns.
        public static System.Data.DataTable CreateDataTableFields<T>()
        {
            // GetProperties order decides column order; PublishData looks columns up by name, so
            // the order matters only for positional row adds.
            PropertyInfo[] props = typeof(T).GetProperties();
            System.Data.DataTable dataTable = new System.Data.DataTable();
            foreach (var prop in props)
            {
                // DataColumn cannot take a Nullable<T> type, so a property of type int? becomes an
                // int column, and null values are then held as DBNull.
                dataTable.Columns.Add(new System.Data.DataColumn(prop.Name, Nullable.GetUnderlyingType(prop.PropertyType) ?? prop.PropertyType));
            }            
            return dataTable;
        }
        #endregion

        /// <summary>
        /// Function will create an empty DataTable with a column for each property of the object.
        /// </summary>
        /// <param name="o"></param>
        /// <returns></returns>
        public static DataTable ObjectToDataTable(object o)
        {
            DataTable dataTable = new DataTable();
            foreach (PropertyInfo prop in o.GetType().GetProperties().ToList())
            {
                // Unlike CreateDataTableFields, the property type is used as it is, so a
                // Nullable<T> property makes Columns.Add throw NotSupportedException.
                dataTable.Columns.Add(prop.Name, prop.PropertyType);
            }
            // The table is named after the runtime type, for example DataPub1Model for an instance
            // of that class; no rows are added.
            dataTable.TableName = o.GetType().Name;
            return dataTable;
        }

        //from here http://stackoverflow.com/questions/7717930/c-sharp-generic-list-to-datatable
        /// <summary>
        /// Function will create a DataTable for a generic list of objects.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="list"></param>
        /// <returns></returns>
        public static DataTable CreateDataTable<T>(IEnumerable<T> list)
        {
            PropertyInfo[] props = typeof(T).GetProperties();
            DataTable dataTable = new DataTable();
            foreach (var prop in props)
            {
                dataTable.Columns.Add(new DataColumn(prop.Name, Nullable.GetUnderlyingType(prop.PropertyType) ?? prop.PropertyType));
            }

            // An empty list gives a table with columns and no rows.
            foreach (T item in list)
            {
                var values = new object[props.Length];
                for (var i = 0; i < props.Length; i++)
                {
                    // values is filled in props order, the same order the columns were added, so
                    // Rows.Add maps each value to its column by position.
                    values[i] = props[i].GetValue(item, null);
                }

                dataTable.Rows.Add(values);
            }
            return dataTable;
        }

        /// <summary>
        /// Returns as soon as the thread starts, so the outcome shows only in the log file and on
        /// the console. A new Thread is a foreground thread by default, so the process does not
        /// exit until the publish finishes.
        /// </summary>
        public static void StartPublish(DataTable dt)
        {
            m_dtQuariRo = dt;
            // Each thread gets its own table, so a second call cannot overwrite it before it is read.
            Thread Read_QuariRo_Thread = new Thread(QuariRo_NewThread);
            Read_QuariRo_Thread.Start(dt);
        }

        static void QuariRo_NewThread(object o)
        {
            DataTable dt = (DataTable)o;
            // Runs exactly once, since i takes only the value 0.
            for (int i = 0; i <= 0; i++)
            {
                PublishData(ref dt);
            }
        }

        /// <summary>
        /// Publishes only the first row of dt. It returns PublishURL on success, or an empty string
        /// after logging the exception. Any failure ends in the catch block, for example a missing
        /// config file, an empty table (Rows[0]), a missing column name or an error status thrown
        /// by GetResponse.
        /// </summary>
        static string PublishData(ref System.Data.DataTable dt, string DataTypeId="", string s1 = "", string s2 = "", string s3 = "", string s4 = "", string s5="")
        {
            try
            {
                // The config file is loaded on every call, even when the settings are already
                // held, so a missing or malformed file fails the publish. It is looked for in the
                // calling assembly's directory, joined with a backslash.
                XDocument xdoc = XDocument.Load(Path.GetDirectoryName(System.Reflection.Assembly.GetCallingAssembly().Location) + "\\" + "QuariRo.Publish.dll.config");
                //LINQ to XML 
                //Search the appSettings elements for the PublishURL, Account and License keys and take their values.
                if (string.IsNullOrEmpty(PublishURL))
                {
                    (from add in xdoc.Element("configuration").Element("appSettings").Elements()
                     select add).ToList().ForEach(add =>
                     {
                         // Elements without a key attribute are skipped. A matching key whose
                         // element has no value attribute throws a NullReferenceException, which
                         // goes to the catch.
                         if (add.Attribute("key") != null && add.Attribute("key").Value=="PublishURL")
                         {
                             PublishURL = add.Attribute("value").Value;
                         }
                         if (add.Attribute("key") != null && add.Attribute("key").Value == "Account")
                         {
                             Account = add.Attribute("value").Value;
                         }
                         if (add.Attribute("key") != null && add.Attribute("key").Value == "License")
                         {
                             License = add.Attribute("value").Value;
                         }
                     });
                }

                // Only some fields are copied. Id, EntryDt, the i and r fields and d2 to d5 keep
                // their defaults, 0 or DateTime.MinValue, in the JSON.
                DataPub1Model DataPub1 = new DataPub1Model();
                DataPub1.Account = Account;
                DataPub1.License = License;
                // ToString turns a DBNull cell into an empty string, so blank string columns are
                // sent as "" rather than null.
                DataPub1.DataTypeId = dt.Rows[0]["DataTypeId"].ToString();
                DataPub1.DataSubTypeId = dt.Rows[0]["DataSubTypeId"].ToString();
                DataPub1.DeviceId = dt.Rows[0]["DeviceId"].ToString();
                DataPub1.DeviceVer = dt.Rows[0]["DeviceVer"].ToString();
                // SentDt is set to the local time at publishing, whatever the table holds.
                DataPub1.SentDt = DateTime.Now;
                DataPub1.s1 = dt.Rows[0]["s1"].ToString();
                DataPub1.s2 = dt.Rows[0]["s2"].ToString();
                DataPub1.s3 = dt.Rows[0]["s3"].ToString();
                DataPub1.s4 = dt.Rows[0]["s4"].ToString();
                DataPub1.s5 = dt.Rows[0]["s5"].ToString();
                DataPub1.s6 = dt.Rows[0]["s6"].ToString();
                DataPub1.s7 = dt.Rows[0]["s7"].ToString();
                DataPub1.s8 = dt.Rows[0]["s8"].ToString();
                DataPub1.s9 = dt.Rows[0]["s9"].ToString();
                DataPub1.s10 = dt.Rows[0]["s10"].ToString();
                // An empty d1 (DBNull) is left at its default value.
                if (!(dt.Rows[0]["d1"] is DBNull)) DataPub1.d1 = Convert.ToDateTime(dt.Rows[0]["d1"]);


                var jsonSerialiser = new JavaScriptSerializer();
                string json = jsonSerialiser.Serialize(DataPub1);
                HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(PublishURL);
                httpWebRequest.Method = "POST";
                httpWebRequest.ContentType = "application/json";
                // JSON with no charset declared is UTF-8; the length is that of the UTF-8 bytes.
                httpWebRequest.ContentLength = Encoding.UTF8.GetByteCount(json);

                // UTF8Encoding(false) writes no byte-order mark, so the bytes sent match the
                // ContentLength counted above; a BOM would add three bytes beyond it.
                StreamWriter requestWriter = new StreamWriter(httpWebRequest.GetRequestStream(), new UTF8Encoding(false));
                requestWriter.Write(json);
                requestWriter.Close();

                // GetResponse throws WebException for 4xx and 5xx statuses, so those reach the
                // catch as errors rather than the warning below.
                WebResponse webResponse = httpWebRequest.GetResponse();
                // The check is on the status text, not the code. Any description other than
                // "Created" is logged as a warning, even for another 2xx status, and the body is
                // still read.
                if (((HttpWebResponse)webResponse).StatusDescription != "Created")
                {
                    WriteToErrorLog(LogCategory.Warning, ((HttpWebResponse)webResponse).StatusDescription);
                }
                Stream webStream = webResponse.GetResponseStream();
                StreamReader responseReader = new StreamReader(webStream);
                // The response body is only echoed to the console and does not affect the return
                // value.
                Console.WriteLine(responseReader.ReadToEnd());
                responseReader.Close();
                webStream.Close();
                webResponse.Close();
                return PublishURL;
            }
            catch (Exception x)
            {
                // x.ToString() already includes the stack trace, so it goes in as the message and
                // stkTrace stays empty.
                WriteToErrorLog(LogCategory.Error, x.ToString());
                return "";
            }
        }

        #region WriteToErrorLog
        /// <summary>
        /// Appends one entry to the log file and returns true, or false if anything throws, so
        /// logging never raises an exception to its caller. A null category is treated as Error.
        /// Debug matches no branch below, so it adds only the empty trailing write.
        /// </summary>
        public static Boolean WriteToErrorLog(LogCategory logCategory = null, string sMsg = "", string stkTrace = "")
        {
            try
            {
                if (logCategory == null) logCategory = LogCategory.Error;
                string sPath = Get_LogPathAndFileName();

                // Opening with OpenOrCreate and closing straight away makes sure the file exists
                // before the append below.
                FileStream fs = new FileStream(sPath, FileMode.OpenOrCreate, FileAccess.ReadWrite);
                StreamWriter m_streamWriter = new StreamWriter(fs);
                m_streamWriter.Close();
                fs.Close();

                FileStream f = new FileStream(sPath, FileMode.Append, FileAccess.Write);
                StreamWriter m_streamWriter2 = new StreamWriter(f);
                // "u" is the universal sortable pattern, yyyy-MM-dd HH:mm:ssZ. It applies no
                // time-zone conversion, so the local time is written with a Z suffix.
                string sTimeFormat = "u"; // long date plus long time;
                if (logCategory != null)
                {
                    // StartProg writes a banner with the assembly name, major.minor version, user,
                    // machine and OS details. EndProg closes with the matching double rule.
                    if (logCategory.Value == LogCategory.StartProg.Value)
                    {
                        m_streamWriter2.Write("==========================================================================================");
                        m_streamWriter2.Write(Assembly.GetExecutingAssembly().GetName().Name + " ~ Ver." + Assembly.GetExecutingAssembly().GetName().Version.Major.ToString() + "." + Assembly.GetExecutingAssembly().GetName().Version.Minor.ToString());
                        m_streamWriter2.Write("Log Type: Start Program");
                        m_streamWriter2.Write("User Name: " + Environment.UserName);
                        m_streamWriter2.Write("Machine Name: " + Environment.MachineName);
                        m_streamWriter2.Write("OS Version: " + Environment.OSVersion?.ToString() + ", OS SP: " + Environment.OSVersion.ServicePack + ", OS Platform: " + Environment.OSVersion.Platform.ToString() + "-bit, OS Version String: " + Environment.OSVersion.VersionString);
                        if (sMsg != string.Empty) m_streamWriter2.Write("Message: " + sMsg);
                        m_streamWriter2.Write("Date/Time: " + DateTime.Now.ToString(sTimeFormat));
                        m_streamWriter2.Write("------------------------------------------------------------------------------------------");
                    }
                    else if (logCategory.Value == LogCategory.Min.Value)
                    {
                        // Min writes the message alone, with no type label, time or separator.
                        m_streamWriter2.Write(sMsg);
                    }
                    else if (logCategory.Value == LogCategory.Error.Value)
                    {
                        m_streamWriter2.Write("Log Type: Exception");
                        if (sMsg != string.Empty) m_streamWriter2.Write("Message: " + sMsg);
                        if (stkTrace != string.Empty) m_streamWriter2.Write("StackTrace: " + stkTrace);                        
                        m_streamWriter2.Write("Date/Time: " + DateTime.Now.ToString(sTimeFormat));
                        m_streamWriter2.Write("------------------------------------------------------------------------------------------");
                    }
                    else if (logCategory.Value == LogCategory.Info.Value)
                    {
                        m_streamWriter2.Write("Log Type: Info");
                        if (sMsg != string.Empty) m_streamWriter2.Write("Message: " + sMsg);                        
                        m_streamWriter2.Write("Date/Time: " + DateTime.Now.ToString(sTimeFormat));
                        m_streamWriter2.Write("------------------------------------------------------------------------------------------");
                    }                    
                    else if (logCategory.Value == LogCategory.Warning.Value)
                    {
                        m_streamWriter2.Write("Log Type: Warn");
                        if (sMsg != string.Empty) m_streamWriter2.Write("Message: " + sMsg);                        
                        m_streamWriter2.Write("Date/Time: " + DateTime.Now.ToString(sTimeFormat));
                        m_streamWriter2.Write("------------------------------------------------------------------------------------------");
                    }
                    else if (logCategory.Value == LogCategory.Trace.Value)
                    {
                        m_streamWriter2.Write("Log Type: Trace");
                        if (sMsg != string.Empty) m_streamWriter2.Write("Message: " + sMsg);                        
                        m_streamWriter2.Write("Date/Time: " + DateTime.Now.ToString(sTimeFormat));
                        m_streamWriter2.Write("------------------------------------------------------------------------------------------");
                    }
                    else if (logCategory.Value == LogCategory.EndProg.Value)
                    {
                        m_streamWriter2.Write("Log Type: End");
                        if (sMsg != string.Empty) m_streamWriter2.Write("Message: " + sMsg);                        
                        m_streamWriter2.Write("Date/Time: " + DateTime.Now.ToString(sTimeFormat));
                        m_streamWriter2.Write("==========================================================================================");
                    }
                }

                m_streamWriter2.Write("");
                m_streamWriter2.Close();
                f.Close();

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// The path is the per-user ApplicationData folder plus "&lt;assembly name&gt; log.txt", so
        /// every program using this assembly writes to one shared file for each user.
        /// </summary>
        public static string Get_LogPathAndFileName()
        {
            string AppName = Assembly.GetExecutingAssembly().GetName().Name;
            string sPath = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);
            // Only the folder is created here; WriteToErrorLog creates the file itself.
            if (!Directory.Exists(sPath))
                Directory.CreateDirectory(sPath);
            sPath = sPath + "\\" + AppName + " log.txt";

            return sPath;
        }
        #endregion

        #region FormatBytes
        /// <summary>
        /// Chooses the unit by comparing with powers of 1000 while scaling by powers of 1024. Below
        /// 1000 it returns the count with "B", for example 999 gives "999B".
        /// </summary>
        static string FormatBytes(long bytes)
        {
            if (bytes < Math.Pow(1000, 1))
                return (Convert.ToString(bytes) + "B");
            if (bytes < Math.Pow(1000, 2))
                return string.Format("{0}^{1:#0.00}", bytes / Math.Pow(1024, 1), 2) + "KB";
            if (bytes < Math.Pow(1000, 3))
                return string.Format("{0}^{1:#0.00}", bytes / Math.Pow(1024, 2), 2) + "MB";
            return string.Format("{0}^{1:#0.00}", bytes / Math.Pow(1024, 3), 2) + "GB";
        }
        #endregion
    }
}

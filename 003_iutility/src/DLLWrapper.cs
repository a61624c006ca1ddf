/*
 * Connects the add-on to the CAD host in three ways. It makes COM calls on the IntelliCAD
 * application found in the running object table for the current process. It calls native
 * sds_getenv and sds_setenv imports, choosing one by the registry key read from IxdeRoBRAND.in. It
 * also reads and writes values under HKEY_CURRENT_USER. Separately, it keeps two editable lists,
 * line widths and text heights, in an XML config file: the Get methods read the file into static
 * lists or fall back to built-in values, and the Add, Update and Remove methods rewrite the file
 * without touching those lists. COM wrappers fetched for a task are freed through UnLoadIxdeRoTELE
 * once their values have been copied out.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Linq;
using Microsoft.Win32;
using System.IO;
using Microsoft.VisualBasic;
using System.Xml;
using System.Collections.Generic;
using IntellicadDotNetLoader;

namespace iutility
{
    /// <summary>
    /// Static helpers shared by the add-on. Most members attach to the IntelliCAD instance of the
    /// current process through COM, and the line width and text height lists live in
    /// IxdeRoBRANDLine.config under GblVal.AppPath.
    /// </summary>
    public static class DLLWrapper
    {
        /// <summary>
        /// Each native entry point is imported twice, once from each host executable, with cdecl
        /// calls and UTF-16 strings. GetEnvironment and SetEnvironment decide which import to call,
        /// and a call through an import whose module cannot be found throws DllNotFoundException.
        /// </summary>
        [DllImport("icad.exe", CharSet = CharSet.Unicode, EntryPoint="sds_setenv", CallingConvention = CallingConvention.Cdecl)]
        [System.Security.SuppressUnmanagedCodeSecurity]
        public static extern int sds_setenv(string var, string val);
        [DllImport("pcad.exe", CharSet = CharSet.Unicode, EntryPoint="sds_setenv", CallingConvention = CallingConvention.Cdecl)]
        [System.Security.SuppressUnmanagedCodeSecurity]
        public static extern int sds_setenv2017(string var, string val);
        /// <summary>
        /// The native side writes the value into the StringBuilder, which the marshaller passes as
        /// a writable UTF-16 buffer of its current capacity.
        /// </summary>
        [DllImport("icad.exe", CharSet = CharSet.Unicode, EntryPoint="sds_getenv", CallingConvention = CallingConvention.Cdecl)]
        [System.Security.SuppressUnmanagedCodeSecurity]
        extern static int sds_getenv(string sym, StringBuilder var);
        [DllImport("pcad.exe", CharSet = CharSet.Unicode, EntryPoint="sds_getenv", CallingConvention = CallingConvention.Cdecl)]
        [System.Security.SuppressUnmanagedCodeSecurity]
        extern static int sds_getenv2017(string sym, StringBuilder var);

        public static void RunCommand(string cmd)
        {
            // Get the running IntelliCAD instance
            IntelliCAD.Application icadApp = ConnectToComHost(System.Diagnostics.Process.GetCurrentProcess().Id);
            // The connection is looked up anew on each call, for the instance whose process id
            // equals this process, so the add-on drives the host it is loaded in.
            IntelliCAD.Document icadDoc = icadApp.ActiveDocument;

            // The string reaches the active drawing as command-line input.
            // LoadIxdeRoBRAND2_acadlsp shows the form, ending its string with a space that submits
            // it.
            icadDoc.SendCommand(cmd);
        }

        public static int RGBtoACI(string rgb)
        {
            // Expects decimal "r,g,b" text: for example, "255,128,0" gives r=255, g=128, b=0.
            // Fewer than three parts throws IndexOutOfRangeException, a part above 255 throws
            // OverflowException, and parts after the third are ignored.
            string[] rgbParts = rgb.Split(',');
            byte r = Convert.ToByte(rgbParts[0]);
            byte g = Convert.ToByte(rgbParts[1]);
            byte b = Convert.ToByte(rgbParts[2]);
            // Teigha maps the triple to an index of the ACI palette, and that index is what the
            // caller receives.
            return Teigha.Colors.EntityColor.LookUpAci(r, g, b);
        }


        /// <summary>
        /// The host is chosen by a substring match on the registry key from IxdeRoBRAND.in. Keys
        /// containing r17 to r22 or r24 go to the "2017" import, and any other key, including an
        /// empty one, goes to the other import. GetRegisterkey reopens the file on every test, so
        /// one call can read it up to seven times.
        /// </summary>
        public static string GetEnvironment(string variable)
        {
            // The native call writes into the buffer, which has room for a setting value.
            StringBuilder result = new StringBuilder(1024);
            // ToLower makes the test case-insensitive. The seven substring tests are ORed, so a
            // key such as "...\R21.0\..." matches "r21", while a key naming only r23, or no
            // release at all, goes to sds_getenv.
            if(GetRegisterkey().ToLower().Contains("r17")
                || GetRegisterkey().ToLower().Contains("r18")
                || GetRegisterkey().ToLower().Contains("r19")
                || GetRegisterkey().ToLower().Contains("r20")
                || GetRegisterkey().ToLower().Contains("r21")
                || GetRegisterkey().ToLower().Contains("r22")
                || GetRegisterkey().ToLower().Contains("r24")
                )
            {
                sds_getenv2017(variable, result);
            }
            else
            {
                sds_getenv(variable, result);
            }

            // The native return code is not read. The text the call left in the buffer is
            // returned, which is an empty string if nothing was written.
            return result.ToString();
        }

        public static void SetEnvironment(string variable, string value)
        {
            // Same seven-way test as in GetEnvironment. The two must stay identical so that a
            // value written here is read back from the same host.
            if (GetRegisterkey().ToLower().Contains("r17")
                || GetRegisterkey().ToLower().Contains("r18")
                || GetRegisterkey().ToLower().Contains("r19")
                || GetRegisterkey().ToLower().Contains("r20")
                || GetRegisterkey().ToLower().Contains("r21")
                || GetRegisterkey().ToLower().Contains("r22")
                || GetRegisterkey().ToLower().Contains("r24")
                )
            {
                // The native return code is discarded, so a failed write is not reported.
                sds_setenv2017(variable, value);
            }
            else
            {
                sds_setenv(variable, value);
            }

        }

        /// <summary>
        /// Stores every value of the map as a string in the LTC xrecord of the IxdeRoBRAND
        /// dictionary, creating the dictionary and the record when they are missing. Errors are
        /// shown in a message box and are not rethrown.
        /// </summary>
        public static void SetLTCXData(DataMap data)
        {
            try
            {
                IntelliCAD.Application icadApp = ConnectToComHost(System.Diagnostics.Process.GetCurrentProcess().Id);
                IntelliCAD.Dictionary dictionary = null;
                IntelliCAD.Document icadDoc = icadApp.ActiveDocument;

                // A lookup that throws is treated like an absent entry: dictionary stays null and
                // the next step creates it. The XRecord lookup below follows the same pattern, and
                // its 'as' cast also gives null when LTC exists but is not an XRecord.
                try {
                    dictionary = icadDoc.Dictionaries.Item("IxdeRoBRAND");
                }
                catch (Exception) { }

                if (dictionary == null)
                {
                    dictionary = icadDoc.Dictionaries.Add("IxdeRoBRAND");
                }

                if (dictionary != null)
                {
                    IntelliCAD.XRecord xRecord = null;

                    try
                    {
                        xRecord = dictionary.Item("LTC") as IntelliCAD.XRecord;
                    }
                    catch (Exception) { }

                    if (xRecord == null)
                    {
                        xRecord = dictionary.AddXRecord("LTC");
                    }
                    if (xRecord != null)
                    {
                        // Every value gets group code 1, so the record is a flat list of strings
                        // without the map's keys, in the order GetKeys returns them. Example: a
                        // map with keys A and B gives codes {1, 1} and values {A's string, B's
                        // string}.
                        short groupCode = 1;
                        short[] dataKey = new short[] { };
                        object[] dataValue = new object[] { };

                        foreach (string key in data.GetKeys())
                        {
                            // Both arrays grow by one per key and stay the same length, because
                            // SetXRecordData pairs code i with value i. An empty map passes two
                            // empty arrays.
                            Array.Resize<short>(ref dataKey, dataKey.Length + 1);
                            Array.Resize<object>(ref dataValue, dataValue.Length + 1);
                            dataKey.SetValue(groupCode, dataKey.Length - 1);
                            dataValue.SetValue(data.GetStrParam(key), dataValue.Length - 1);
                        }

                        // Element i of dataKey is the group code of element i of dataValue. The
                        // record is written in one call after the loop.
                        xRecord.SetXRecordData(dataKey, dataValue);
                    }
                }
            }
            catch (Exception e)
            {
                System.Windows.Forms.MessageBox.Show(e.Message + ' ' + e.StackTrace);
            }
       }

        public static void ZWSetTextStyle(string p, StringBuilder sb)
        {
        }

        public static void ZWGetVar(string p, StringBuilder sb)
        {
        }

        public static void ZWSetVar(string p, double p_2)
        {
        }

        public static void InvokezwPostCommand(string cmd)
        {
        }

        public static void zwcad_setenv(string variable, string value)
        {
            // The value lives under HKEY_CURRENT_USER at a fixed path. WriteValue creates any
            // missing subkeys, so the first write also creates the path.
            string ZWCadRegConfigPath = @"Software\ZWSOFT\ZWCAD\2015\en-US\Settings\UserConfig\Config";
            WriteValue(Registry.CurrentUser, ZWCadRegConfigPath, variable, value);
        }

        public static string zwcad_getenv(string variable)
        {
            string ZWCadRegConfigPath = @"Software\ZWSOFT\ZWCAD\2015\en-US\Settings\UserConfig\Config";
            return ReadValue(Registry.CurrentUser, ZWCadRegConfigPath, variable);
        }

        /// <summary>
        /// Reads from the FixedProfile\General subkey of the key in IxdeRoBRAND.in. When the file
        /// has no usable line, the path becomes a root-relative "\FixedProfile\General".
        /// </summary>
        public static string acad_getenv(string variable)
        {
            string ACadRegConfigPath = GetRegisterkey() + @"\FixedProfile\General";

            return ReadValue(Registry.CurrentUser, ACadRegConfigPath, variable);
        }

        /// <summary>
        /// Only the first line of IxdeRoBRAND.in is used. The key is the third '$'-separated
        /// field, for example "a$b$Software\X\R20" gives "Software\X\R20". A line with fewer fields
        /// shows an error and returns empty. A missing file throws.
        /// </summary>
        public static string GetRegisterkey()
        {
            using(StreamReader reader = new StreamReader(GblVal.AppPath + "\\IxdeRoBRAND.in"))
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    try
                    {
                        // Trim removes spaces around the line before the split, so they do not end
                        // up in the first or last field.
                        string[] fields = line.Trim().Split('$');
                        return fields[2];
                    }
                    catch (System.Exception e)
                    {
                        System.Windows.Forms.MessageBox.Show("Error : " + e.Message, "IxdeRo BRAND", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                        return string.Empty;
                    }
                }
            }
            // Reached only when the file has no lines at all.
            return string.Empty;
        }

        /// <summary>
        /// Returns null when the subkey or the value is missing, and otherwise the value's
        /// ToString(). The opened key is closed before returning.
        /// </summary>
        public static string ReadValue(RegistryKey regGroup, string subKey, string keyName)
        {
            RegistryKey tmpKey;
            // OpenSubKey opens the key read-only, and a missing path gives null rather than an
            // exception.
            tmpKey = regGroup.OpenSubKey(subKey);
            if (tmpKey == null)
            {
                return null;
            }
            try
            {
                // GetValue gives null for an absent name, and calling ToString on that null
                // throws; the catch turns it into a null result.
                return tmpKey.GetValue(keyName).ToString();
            }
            catch
            {
                return null;
            }
            finally
            {
                tmpKey.Close();
            }
        }

        /// <summary>
        /// 写注册表
        /// </summary>
        /// <param name="regGroup">注册表基本项</param>
        /// <param name="subKey">相对于基本项的路径</param>
        /// <param name="KeyName">键名</param>
        /// <param name="Value">键值</param>
        public static void WriteValue(RegistryKey regGroup, string subKey, string KeyName, object Value)
        {
            RegistryKey tmpKey;
            // CreateSubKey opens the key for writing, creating it and any missing parents first,
            // so writing to a new path needs no setup.
            tmpKey = regGroup.CreateSubKey(subKey);
            if (tmpKey == null)
            {
                return;
            }
            try
            {
                // SetValue picks the registry type from the runtime type of Value: a string is
                // stored as REG_SZ and an int as REG_DWORD. Errors here are swallowed, and the
                // caller is not told.
                tmpKey.SetValue(KeyName, Value);
                tmpKey.Close();
            }
            catch
            {
            }
        }

        public static void SetVar(int value)
        {
            IntelliCAD.Application icadApp = ConnectToComHost(System.Diagnostics.Process.GetCurrentProcess().Id);

            // Both variables get the same value; for example, SetVar(0) sets ATTDIA and ATTREQ to
            // 0 in the active drawing. They govern how attribute values are asked for when a block
            // is inserted.
            icadApp.ActiveDocument.SetVariable("ATTDIA", value);
            icadApp.ActiveDocument.SetVariable("ATTREQ", value);
        }

        public static void addicadevents()
        {
            IntelliCAD.Application icadApp = ConnectToComHost(System.Diagnostics.Process.GetCurrentProcess().Id);
        }

        public static void LoadIxdeRoBRAND2_acadlsp()
        {
            IntelliCAD.Application icadApp = ConnectToComHost(System.Diagnostics.Process.GetCurrentProcess().Id);

            // The string is an AutoLISP load call sent as command-line input, and the trailing
            // space submits it. The file is named without a folder, so the host resolves it
            // through its own search paths.
            icadApp.ActiveDocument.SendCommand("(load \"IxdeRoBRAND_icad2013.lsp\") ");
        }

        public static List<string> GetTextStyleList()
        {
            IntelliCAD.Application icadApp = ConnectToComHost(System.Diagnostics.Process.GetCurrentProcess().Id);
            List<string> styleNames = new List<string>();
          
            IntelliCAD.TextStyles ts = icadApp.ActiveDocument.TextStyles;
            IntelliCAD.TextStyle ti = null;
            
            // Indexes run from 0 to Count - 1, and styles with a null or empty name are left out
            // of the list.
            for (int i = 0; i < ts.Count; i++)
            {
                ti = ts.Item(i);
                    if (ti.Name != null && ti.Name != String.Empty)
                    {
                        styleNames.Add(ti.Name);
                    }
            }
            // Each of the three styles is checked by name, ignoring case, and added to the drawing
            // when absent, so the first call changes the drawing. Example: a drawing with Standard
            // and ARIAL returns Standard, ARIAL, Isocp, Isocp2, with the last two newly created.
            if (styleNames.Where(s => s.ToLower() == "arial").ToArray().Length == 0)
            {
                ti =ts.Add("Arial");
                ti.FontFile = "arial.ttf";
                // Height 0 leaves the style without a fixed height, so text placed with it takes
                // its height from the command.
                ti.Height = 0;
                styleNames.Add(ti.Name);
            }

            if (styleNames.Where(s => s.ToLower() == "isocp").ToArray().Length == 0)
            {
                ti = ts.Add("Isocp");
                ti.FontFile = "isocp.shx";
                ti.Height = 0;
                styleNames.Add(ti.Name);
            }

            if (styleNames.Where(s => s.ToLower() == "isocp2").ToArray().Length == 0)
            {
                ti = ts.Add("Isocp2");
                ti.FontFile = "isocp2.shx";
                ti.Height = 0;
                styleNames.Add(ti.Name);
            }

            return styleNames;
        }

        public static List<string> GetLineTypeList()
        {
            IntelliCAD.Application icadApp = ConnectToComHost(System.Diagnostics.Process.GetCurrentProcess().Id);

            List<string> lineTypeNames = new List<string>();
            IntelliCAD.Linetype lt = null;
            IntelliCAD.Linetypes lts = icadApp.ActiveDocument.Linetypes;
            for (int i = 0; i < lts.Count; i++)
            {
                lt = lts.Item(i);
                if (lt.Name != null && lt.Name != String.Empty)
                {
                    lineTypeNames.Add(lt.Name);
                }
            }

            // The names are copied into .NET strings before the release, so the returned list
            // stays valid after the wrappers for the last linetype, the collection and the
            // application are freed.
            try
            {
                UnLoadIxdeRoTELE(lt);
                UnLoadIxdeRoTELE(lts);
                UnLoadIxdeRoTELE(icadApp);
            }
            catch (Exception e)
            {
                System.Windows.Forms.MessageBox.Show(e.Message + ' ' + e.StackTrace);
            }
            return lineTypeNames;
        }

        private static IntelliCAD.Application ConnectToComHost(int processId)
        {
            // RunObjectsTable.GetActiveObjectsList gives a map whose values are collections of
            // objects. A null map makes this method return null.
            var rot = RunObjectsTable.GetActiveObjectsList("intellicad");
            if (rot == null) { return null; }

            // The value collections are flattened, objects that are not IntelliCAD.Application are
            // skipped, and the first application that passes CheckProcessId wins. With no match,
            // FirstOrDefault gives null, which AddSupportPath checks for.
            return rot
                .SelectMany(pair => pair.Value)
                .OfType<IntelliCAD.Application>()
                .FirstOrDefault(app => CheckProcessId(app, processId));
        }

        private static bool CheckProcessId(IntelliCAD.Application app, int processId)
        {
            // A processId of 0 accepts any application and would return the first one found. Every
            // caller in this class passes the current process id, which limits the match to the
            // host running this code.
            return processId == 0 || app.ProcessID == processId;
        }

        public static bool AddSupportPath()
        {
            try
            {
                // Get the running IntelliCAD instance
                IntelliCAD.Application launchedApplication = ConnectToComHost(System.Diagnostics.Process.GetCurrentProcess().Id);
                // Null means no application in the table reports this process id. The user gets a
                // message, false is returned, and no settings are touched.
                if (launchedApplication == null)
                {
                    System.Windows.Forms.MessageBox.Show("Flera progeCAD är startade, välj den förs startade programmet");
                    return false;
                }
                bool result = AddSupportPath(launchedApplication);

                try
                {
                    // The application wrapper is released whatever AddSupportPath returned. A
                    // failed release is shown to the user but does not change the result.
                    UnLoadIxdeRoTELE(launchedApplication);
                }
                catch (Exception e)
                {
                    System.Windows.Forms.MessageBox.Show(e.Message + ' ' + e.StackTrace);
                }

                return result;
            }
            catch (Exception e)
            {

                System.Windows.Forms.MessageBox.Show("Error AddSupportPath() " + e.Message + ' ' + e.StackTrace);
                return false;
            }
        }

        private static bool AddSupportPath(IntelliCAD.Application icadObject)
        {
            try
            {
                // Each of the eight path lists gets ';' plus GblVal.AppPath only when AppPath is
                // not already a substring of it. Example: BlockFilePath "C:\Blocks" with AppPath
                // "C:\Add" becomes "C:\Blocks;C:\Add", and a second call leaves it as it is. An
                // empty list becomes ";C:\Add". Because the test is a substring match, a list
                // holding "C:\Addons" already counts as containing "C:\Add".
                if (!icadObject.Preferences.Files.BlockFilePath.Contains(GblVal.AppPath))
                {
                    icadObject.Preferences.Files.BlockFilePath += ';' + GblVal.AppPath;
                }

                if (!icadObject.Preferences.Files.ColorBookPath.Contains(GblVal.AppPath))
                {
                    icadObject.Preferences.Files.ColorBookPath += ';' + GblVal.AppPath;
                }

                if (!icadObject.Preferences.Files.DrawingFilePath.Contains(GblVal.AppPath))
                {
                    icadObject.Preferences.Files.DrawingFilePath += ';' + GblVal.AppPath;
                }

                if (!icadObject.Preferences.Files.FontFilePath.Contains(GblVal.AppPath))
                {
                    icadObject.Preferences.Files.FontFilePath += ';' + GblVal.AppPath;
                }

                if (!icadObject.Preferences.Files.HelpFilePath.Contains(GblVal.AppPath))
                {
                    icadObject.Preferences.Files.HelpFilePath += ';' + GblVal.AppPath;
                }

                if (!icadObject.Preferences.Files.LogFilePath.Contains(GblVal.AppPath))
                {
                    icadObject.Preferences.Files.LogFilePath += ';' + GblVal.AppPath;
                }

                if (!icadObject.Preferences.Files.PrintOutputPath.Contains(GblVal.AppPath))
                {
                    icadObject.Preferences.Files.PrintOutputPath += ';' + GblVal.AppPath;
                }

                if (!icadObject.Preferences.Files.PrintStylePath.Contains(GblVal.AppPath))
                {
                    icadObject.Preferences.Files.PrintStylePath += ';' + GblVal.AppPath;
                }
            }
            catch (Exception e)
            {
                // A failure partway leaves the lists already appended in place and returns false.
                System.Windows.Forms.MessageBox.Show("Error AddSupportPath(object) " + e.Message + ' ' + e.StackTrace);
                return false;
            }
            return true;
        }

        public static void UnLoadIxdeRoTELE(Object comObject)
        {
            // ReleaseComObject lowers the wrapper's reference count, and FinalReleaseComObject
            // drops it to zero, detaching the wrapper from its COM object. Any later use of that
            // wrapper from .NET throws InvalidComObjectException, so callers must not touch the
            // object afterwards.
            Marshal.ReleaseComObject(comObject);
            Marshal.FinalReleaseComObject(comObject);
            comObject = null;
            // Forcing a collection and waiting for finalizers frees other COM wrappers that are no
            // longer referenced now, rather than at a later collection.
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Rebuilds PlineWidths from every PlineWidth but the one whose Id matches the argument,
        /// ignoring case; entries without an Id, the built-in widths, stay. value is unused. Any
        /// failure returns false.
        /// </summary>
        public static bool RemovePlineW(string Id, string value)
        {
            try
            {
                XmlDocument XmlD = new XmlDocument();
                XmlD.Load(GblVal.AppPath + "\\IxdeRoBRANDLine.config");
                XmlNodeList nodeList = XmlD.GetElementsByTagName("PlineWidth");
                StringBuilder innerXmlList = new StringBuilder();
                // Every PlineWidth element in the file is collected, whatever its parent, and the
                // kept ones are serialized as text, one per line. Example: width 0.5 with no Id
                // and width 2 with Id "abc", called with Id "ABC", keeps only 0.5.
                foreach (XmlNode node in nodeList)
                {
                    if (node.Attributes["Id"] == null || node.Attributes["Id"].Value.ToLower() != Id.ToLower())
                    {
                        innerXmlList.AppendLine(node.OuterXml);
                    }
                }

                // A fresh copy of the file is loaded, and the first PlineWidths element's content
                // is replaced by that text, which is parsed back as XML. The rest of the file
                // stays as loaded, and the whole document is saved over the file.
                var XmlD2 = new XmlDocument();
                XmlD2.Load(GblVal.AppPath + "\\IxdeRoBRANDLine.config");
                XmlNodeList nodeList2 = XmlD2.GetElementsByTagName("PlineWidths");
                // With no PlineWidths element the indexer gives null, the assignment throws, and
                // false is returned before anything is saved.
                nodeList2[0].InnerXml = innerXmlList.ToString();
                XmlD2.Save(GblVal.AppPath + "\\IxdeRoBRANDLine.config");

                return true;
            }
            catch (Exception) { return false; }
        }

        /// <summary>
        /// Replaces the text of the entries whose Id matches, ignoring case, and keeps all other
        /// entries as they are. newvalue is stored as text.
        /// </summary>
        public static bool UpdatePlineW(string Id, string newvalue)
        {
            try
            {
                XmlDocument XmlD = new XmlDocument();
                XmlD.Load(GblVal.AppPath + "\\IxdeRoBRANDLine.config");
                XmlNodeList nodeList = XmlD.GetElementsByTagName("PlineWidth");
                StringBuilder innerXmlList = new StringBuilder();
                foreach (XmlNode node in nodeList)
                {
                    if (node.Attributes["Id"] != null && node.Attributes["Id"].Value.ToLower() == Id.ToLower())
                    {
                        // Setting InnerText replaces the element's content with one escaped text
                        // node and keeps the Id and isCustom attributes. Entries without an Id
                        // never match, so built-in widths are not changed.
                        node.InnerText = newvalue;
                    }
                    innerXmlList.AppendLine(node.OuterXml);
                }

                // Same rewrite as in RemovePlineW: the serialized list replaces the first
                // PlineWidths element of a fresh copy of the file.
                var XmlD2 = new XmlDocument();
                XmlD2.Load(GblVal.AppPath + "\\IxdeRoBRANDLine.config");
                XmlNodeList nodeList2 = XmlD2.GetElementsByTagName("PlineWidths");
                nodeList2[0].InnerXml = innerXmlList.ToString();
                XmlD2.Save(GblVal.AppPath + "\\IxdeRoBRANDLine.config");

                return true;
            }
            catch (Exception) { return false; }
        }

        /// <summary>
        /// Adds a custom width with a new GUID Id. Empty input and the "Redigera / tabort" menu
        /// entry (edit / remove) are skipped. A missing file or a missing PlineWidths element
        /// throws to the caller.
        /// </summary>
        public static void AddPlineW(string value)
        {
            if (String.IsNullOrEmpty(value)) return;
            if (value.ToLower() == "redigera / tabort") return;

            XmlDocument XmlD = new XmlDocument();
            XmlD.Load(GblVal.AppPath + "\\IxdeRoBRANDLine.config");

            XmlNodeList nodeList = XmlD.GetElementsByTagName("PlineWidths");
            XmlNode n = nodeList[0];
            // Appending to InnerXml re-serializes the existing children, adds the new element and
            // parses the result. Escape turns characters such as < and & into entities.
            // Guid.ToString() gives lowercase hex, matching the lowercased Id that GetPlineWList
            // stores. Example: value "1.5" adds a PlineWidth element with isCustom="true", a new
            // Id and the text 1.5.
            n.InnerXml += "<PlineWidth isCustom=\"true\" Id=\"" + Guid.NewGuid().ToString() + "\" >" + System.Security.SecurityElement.Escape(value) + "</PlineWidth>";

            XmlD.Save(GblVal.AppPath + "\\IxdeRoBRANDLine.config");
        }

        /// <summary>
        /// Filled by GetPlineWList on each call and left untouched by the add, update and remove
        /// methods, so it reflects the file as of the last read.
        /// </summary>
        public static List<PlineWItem> currentPlineWList { get; set; }

        // addning av listan med pliney
        public static List<PlineWItem> GetPlineWList()
        {
            currentPlineWList = new List<PlineWItem>();
            try
            {
                XmlDocument XmlD = new XmlDocument();
                XmlD.Load(GblVal.AppPath + "\\IxdeRoBRANDLine.config");
                XmlNodeList nodeList = XmlD.GetElementsByTagName("PlineWidth");
                foreach (XmlNode node in nodeList)
                {
                    PlineWItem item = new PlineWItem();
                    // The element text serves as both label and value, so the width stays text and
                    // is not parsed here.
                    item.DisplayMember = node.InnerText;
                    item.ValueMember = node.InnerText;
                    // A node without isCustom throws here, and the built-in widths then replace
                    // the widths read so far.
                    item.IsCustom = node.Attributes["isCustom"].Value.ToLower() == "true";
                    if (node.Attributes["Id"] != null)
                    {
                        item.Id = node.Attributes["Id"].Value.ToLower();
                    }
                    currentPlineWList.Add(item);
                }
            }
            catch (Exception)
            {
                // Twenty-nine built-in widths from 0 to 100 are read from the string below. None
                // of them has an Id, and nothing is written back to disk.
                currentPlineWList = new List<PlineWItem>();
                XmlDocument XmlD = new XmlDocument();
                string builtInWidths = "<configuration>"
                    + "<PlineWidths>"
                        + "<PlineWidth isCustom=\"false\">0</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">0.1</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">0.2</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">0.3</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">0.4</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">0.5</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">0.6</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">0.7</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">0.8</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">0.9</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">1</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">2</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">3</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">4</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">5</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">6</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">7</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">8</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">9</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">10</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">20</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">30</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">40</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">50</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">60</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">70</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">80</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">90</PlineWidth>"
                        + "<PlineWidth isCustom=\"false\">100</PlineWidth>"
                        + "</PlineWidths>"

                    + "</configuration>";

                XmlD.LoadXml(builtInWidths);
                XmlNodeList nodeList = XmlD.GetElementsByTagName("PlineWidth");

                foreach (XmlNode node in nodeList)
                {
                    PlineWItem item = new PlineWItem();
                    // InnerXml equals the text here because the built-in values hold no markup.
                    // IsCustom is false and Id stays null for each of them.
                    item.DisplayMember = node.InnerXml;
                    item.ValueMember = node.InnerXml;
                    item.IsCustom = node.Attributes["isCustom"].Value.ToLower() == "true";
                    if (node.Attributes["Id"] != null)
                    {
                        item.Id = node.Attributes["Id"].Value.ToLower();
                    }
                    currentPlineWList.Add(item);
                }
            }
            return currentPlineWList;
        }

        public static bool RemoveTextHeight(string displaytext)
        {
            try
            {
                XmlDocument XmlD = new XmlDocument();
                XmlD.Load(GblVal.AppPath + "\\IxdeRoBRANDLine.config");

                // Matching uses the DisplayText attribute, ignoring case, not the value, and every
                // matching entry is removed, built-in or custom. Example: "texthöjd 2,5 mm"
                // removes the entry labelled "Texthöjd 2,5 mm".
                XmlNodeList nodeList = XmlD.GetElementsByTagName("TextHeight");
                StringBuilder innerXmlList = new StringBuilder();
                foreach (XmlNode node in nodeList)
                {
                    // An entry without DisplayText throws here, and the method then returns false
                    // before anything is saved.
                    string tmpDisplayText = node.Attributes["DisplayText"].Value;
                    if (displaytext.ToLower() != tmpDisplayText.ToLower())
                    {
                        innerXmlList.AppendLine(node.OuterXml);
                    }
                }

                // The kept entries replace the first TextHeights element of a fresh copy of the
                // file, as in RemovePlineW.
                var XmlD2 = new XmlDocument();
                XmlD2.Load(GblVal.AppPath + "\\IxdeRoBRANDLine.config");
                XmlNodeList nodeList2 = XmlD2.GetElementsByTagName("TextHeights");
                nodeList2[0].InnerXml = innerXmlList.ToString();
                XmlD2.Save(GblVal.AppPath + "\\IxdeRoBRANDLine.config");

                return true;
            }
            catch (Exception) { return false; }
        }

        public static bool UpdateTextHeight(string displaytext, string value)
        {
            try
            {
                XmlDocument XmlD = new XmlDocument();
                XmlD.Load(GblVal.AppPath + "\\IxdeRoBRANDLine.config");
                XmlNodeList nodeList = XmlD.GetElementsByTagName("TextHeight");
                StringBuilder innerXmlList = new StringBuilder();
                foreach (XmlNode node in nodeList)
                {
                    string tmpDisplayText = node.Attributes["DisplayText"].Value;
                    if (displaytext.ToLower() == tmpDisplayText.ToLower())
                    {
                        node.InnerText = value;
                        // The label is rebuilt from the new value with dots turned into commas:
                        // "4.5" gives "Texthöjd 4,5 mm", and "4" gives "Texthöjd 4 mm", not "4,0".
                        // Later Remove or Update calls must pass the new label, since matching is
                        // by DisplayText.
                        string newDisplayText = "Texthöjd " + value.Replace(".", ",") + " mm";
                        node.Attributes["DisplayText"].Value = newDisplayText;
                    }
                    innerXmlList.AppendLine(node.OuterXml);
                }
                var XmlD2 = new XmlDocument();
                XmlD2.Load(GblVal.AppPath + "\\IxdeRoBRANDLine.config");
                XmlNodeList nodeList2 = XmlD2.GetElementsByTagName("TextHeights");
                nodeList2[0].InnerXml = innerXmlList.ToString();
                XmlD2.Save(GblVal.AppPath + "\\IxdeRoBRANDLine.config");
                return true;
            }
            catch (Exception) { return false; }
        }

        /// <summary>
        /// Heights equal to one of the built-in values 1.8, 2.5, 3, 3.5, 5, 7 or 10 are never
        /// added. Other values are appended as custom entries. Duplicate custom values are not
        /// checked.
        /// </summary>
        public static void AddTextHeight(string displaytext, string value)
        {
            // Only value is checked, not displaytext, so a built-in height is refused even under a
            // new label.
            if (GblVal.ConvertToDoubleQ(value) == 1.8
                || GblVal.ConvertToDoubleQ(value) == 2.5
                || GblVal.ConvertToDoubleQ(value) == 3.0
                || GblVal.ConvertToDoubleQ(value) == 3.5
                || GblVal.ConvertToDoubleQ(value) == 5.0
                || GblVal.ConvertToDoubleQ(value) == 7.0
                || GblVal.ConvertToDoubleQ(value) == 10.0)
            {
            }
            else
            {
                // The menu-entry check sits only on this branch and compares the label, not the
                // value.
                if (displaytext.ToLower() == "redigera / tabort") return;
                XmlDocument XmlD = new XmlDocument();
                XmlD.Load(GblVal.AppPath + "\\IxdeRoBRANDLine.config");

                XmlNodeList nodeList = XmlD.GetElementsByTagName("TextHeights");
                XmlNode n = nodeList[0];
                // Label and value are both escaped before going into the markup. The new entry
                // carries isCustom="true" but no Id, so later calls find it only by its label.
                // Example: label "Texthöjd 4 mm" with value "4" appends a TextHeight element with
                // that DisplayText and the text 4.
                n.InnerXml += "<TextHeight isCustom=\"true\" DisplayText=\"" + System.Security.SecurityElement.Escape(displaytext) + "\">" + System.Security.SecurityElement.Escape(value) + "</TextHeight>";

                XmlD.Save(GblVal.AppPath + "\\IxdeRoBRANDLine.config");
            }
        }

        /// <summary>
        /// Filled only by GetTexHeightList and left as it is by the add, update and remove methods.
        /// </summary>
        public static List<HeightItem> currentHeightList { get; set; }

        //addning av Texthöjd listan
        public static DataMap GetTexHeightList()
        {
            // heightMap is keyed by DisplayText, so a repeated label keeps the last value while
            // currentHeightList still holds both entries.
            DataMap heightMap = new DataMap();
            currentHeightList = new List<HeightItem>();
            try
            {
                XmlDocument XmlD = new XmlDocument();
                XmlD.Load(GblVal.AppPath + "\\IxdeRoBRANDLine.config");
                XmlNodeList nodeList = XmlD.GetElementsByTagName("TextHeight");
                foreach (XmlNode node in nodeList)
                {
                    string displayText = node.Attributes["DisplayText"].Value;
                    heightMap[displayText] = node.InnerText;

                    HeightItem item = new HeightItem();
                    item.DisplayMember = displayText;
                    // Reads back the text just stored under the same label, so ValueMember equals
                    // node.InnerText.
                    item.ValueMember = heightMap.GetStrParam(displayText);
                    // An entry without isCustom throws here and sends the method to the built-in
                    // list below.
                    item.IsCustom = node.Attributes["isCustom"].Value.ToLower() == "true";
                    currentHeightList.Add(item);

                }
            }
            catch (Exception)
            {
                // Used when the file is missing or invalid: the built-in heights replace the
                // entries read before the error, and nothing is written back to disk.
                heightMap = new DataMap();
                currentHeightList = new List<HeightItem>();
                XmlDocument XmlD = new XmlDocument();
                string builtInHeights = "<configuration>"
                + "<TextHeights>"
                    + "<TextHeight DisplayText=\"Texthöjd 1,8 mm\">1.8</TextHeight>"
                    + "<TextHeight DisplayText=\"Texthöjd 2,5 mm\">2.5</TextHeight>"
                    + "<TextHeight DisplayText=\"Texthöjd 3,0 mm\">3</TextHeight>"
                    + "<TextHeight DisplayText=\"Texthöjd 3,5 mm\">3.5</TextHeight>"
                    + "<TextHeight DisplayText=\"Texthöjd 5,0 mm\">5</TextHeight>"
                    + "<TextHeight DisplayText=\"Texthöjd 7,0 mm\">7</TextHeight>"
                    + "<TextHeight DisplayText=\"Texthöjd 10,0 mm\">10</TextHeight>"
                    + "</TextHeights>"
                + "</configuration>";

                XmlD.LoadXml(builtInHeights);
                XmlNodeList nodeList = XmlD.GetElementsByTagName("TextHeight");
                foreach (XmlNode node in nodeList)
                {
                    string displayText = node.Attributes["DisplayText"].Value;
                    heightMap[displayText] = node.InnerXml;
                    // IsCustom stays false for the built-in heights. They are the same seven
                    // values that AddTextHeight refuses to add.
                    currentHeightList.Add(new HeightItem { DisplayMember = displayText, ValueMember = node.InnerXml });
                }
            }
            // The caller gets the label-to-value map, and the item list is available through
            // currentHeightList.
            return heightMap;
        }
        
    }
}

// Stands in for Excel's Application, Workbooks, Workbook and WorksheetFunction objects as an
// add-in reaches them late-bound, with the loading of the add-in's modules, the calculation of
// every formula cell and the RTD servers' topics.
using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using AddinExpress.MSO;
using AddinExpress.XL;
using Microsoft.Office.Interop.Excel;

namespace Excel
{
    public class Application : IRTDUpdateEvent
    {
        internal readonly List<ADXAddinModule> Modules = new List<ADXAddinModule>();
        readonly List<ADXExcelAddinModule> functionModules = new List<ADXExcelAddinModule>();
        readonly List<Assembly> addins = new List<Assembly>();
        readonly Dictionary<string, IRtdServer> servers = new Dictionary<string, IRtdServer>(StringComparer.OrdinalIgnoreCase);
        readonly Dictionary<string, int> topicIds = new Dictionary<string, int>();
        readonly Dictionary<int, object> topicValues = new Dictionary<int, object>();
        internal int Pass;
        internal bool Calculating, Dirty;
        bool refreshPending;

        /// <summary>
        /// The window, when there is one: RTD updates are marshalled to its thread.
        /// </summary>
        internal Control Window;

        /// <summary>
        /// Raised after each calculation.
        /// </summary>
        internal event Action Calculated;

        public Application()
        {
            Workbooks = new Workbooks(this);
            WorksheetFunction = new WorksheetFunction(this);
        }

        public Workbooks Workbooks { get; }

        public Workbook ActiveWorkbook { get; internal set; }

        public Sheets Worksheets => ActiveWorkbook?.Worksheets;

        public WorksheetFunction WorksheetFunction { get; }

        /// <summary>
        /// The cell being calculated.
        /// </summary>
        public object Caller { get; internal set; }

        /// <summary>
        /// Every formula cell is calculated at every calculation, so a volatile one is too.
        /// </summary>
        public void Volatile(bool Volatile = true)
        {
        }

        public void LoadAddin(string path)
        {
            // The add-in's own references are looked up in its folder, as Excel does for a
            // registered add-in.
            var folder = Path.GetDirectoryName(Path.GetFullPath(path));
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                var file = Path.Combine(folder, new AssemblyName(e.Name).Name + ".dll");
                return File.Exists(file) ? Assembly.LoadFrom(file) : null;
            };
            LoadAddin(Assembly.LoadFrom(path));
        }

        /// <summary>
        /// Creates the assembly's add-in module (it becomes ADXAddinModule.CurrentInstance), then
        /// its Excel add-in modules, whose public methods become worksheet functions; raises the
        /// startup event and creates the task panes of the module's managers.
        /// </summary>
        public void LoadAddin(Assembly assembly)
        {
            addins.Add(assembly);
            var types = assembly.GetTypes().Where(t => !t.IsAbstract && t.IsSubclassOf(typeof(ADXAddinModule))).ToList();
            var modules = new List<ADXAddinModule>();
            foreach (var t in types.Where(t => !t.IsSubclassOf(typeof(ADXExcelAddinModule))))
            {
                var module = (ADXAddinModule)Activator.CreateInstance(t);
                module.HostApplication = this;
                ADXAddinModule.CurrentInstance = module;
                modules.Add(module);
            }
            foreach (var t in types.Where(t => t.IsSubclassOf(typeof(ADXExcelAddinModule))))
            {
                var module = (ADXExcelAddinModule)Activator.CreateInstance(t);
                module.HostApplication = this;
                functionModules.Add(module);
            }
            Modules.AddRange(modules);
            foreach (var module in modules)
            {
                module.RaiseAddinStartupComplete();
                foreach (var manager in Fields<ADXExcelTaskPanesManager>(module))
                    foreach (var item in manager.Items)
                        item.TaskPaneInstance = (ADXExcelTaskPane)Activator.CreateInstance(assembly.GetType(item.TaskPaneClassName, true));
            }
        }

        /// <summary>
        /// The values of the object's instance fields of type T.
        /// </summary>
        internal static IEnumerable<T> Fields<T>(object o) where T : class
        {
            return o.GetType().GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic)
                .Where(f => f.FieldType == typeof(T)).Select(f => (T)f.GetValue(o)).Where(v => v != null);
        }

        /// <summary>
        /// Calls the worksheet function of that name (case ignored) of a loaded Excel add-in
        /// module. A Range goes to an Object parameter as it is and to a typed one as its value
        /// converted; an omitted or missing argument takes the parameter's default.
        /// </summary>
        internal object Call(string name, List<object> args)
        {
            foreach (var module in functionModules)
            {
                var method = module.GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance).FirstOrDefault(m =>
                    !m.IsSpecialName && typeof(ADXExcelAddinModule).IsAssignableFrom(m.DeclaringType) &&
                    string.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase));
                if (method == null)
                    continue;
                var parameters = method.GetParameters();
                if (args.Count > parameters.Length)
                    throw new FormulaException("#VALUE!");
                var values = new object[parameters.Length];
                try
                {
                    for (int i = 0; i < parameters.Length; i++)
                    {
                        var p = parameters[i];
                        var arg = i < args.Count ? args[i] : Evaluator.Omitted;
                        if (arg == Evaluator.Omitted)
                            values[i] = p.IsOptional ? p.DefaultValue : throw new FormulaException("#VALUE!");
                        else if (p.ParameterType == typeof(object))
                            values[i] = arg;
                        else
                            values[i] = Convert.ChangeType(Range.Deref(arg) ?? (p.ParameterType == typeof(string) ? "" : (object)0.0), p.ParameterType);
                    }
                    return method.Invoke(module, values);
                }
                catch (Exception e) when (!(e is FormulaException))
                {
                    throw new FormulaException("#VALUE!");
                }
            }
            throw new FormulaException("#NAME?");
        }

        /// <summary>
        /// Computes every formula cell of every sheet (a cell read during the calculation is
        /// computed first), then prints each one's address and value.
        /// </summary>
        public void Calculate()
        {
            lock (this)
            {
                var cells = Workbooks.SelectMany(wb => wb.Worksheets.Cast<Worksheet>())
                    .SelectMany(ws => ws.Ranges.Values).Where(r => r.HasFormula).ToList();
                Calculating = true;
                Pass++;
                try
                {
                    foreach (var cell in cells)
                        cell.Calculate();
                }
                finally
                {
                    Calculating = false;
                    Dirty = false;
                }
                foreach (var cell in cells)
                    Console.WriteLine($"{cell.Worksheet.Name}!{cell.Address.Replace("$", "")} = {cell.Text}");
                Console.Out.Flush();
            }
            Calculated?.Invoke();
            if (refreshPending)
                Refresh();
        }

        /// <summary>
        /// Gives the topic's value from the RTD server of that ProgId, started at its first
        /// use; a new topic (the joined strings) is connected first.
        /// </summary>
        internal object Rtd(string progId, object[] topics)
        {
            var key = progId + "\n" + string.Join("\n", topics);
            if (!topicIds.TryGetValue(key, out int id))
            {
                if (!servers.TryGetValue(progId, out IRtdServer server))
                {
                    var type = addins.SelectMany(a => a.GetTypes()).FirstOrDefault(t =>
                        string.Equals(((ProgIdAttribute)Attribute.GetCustomAttribute(t, typeof(ProgIdAttribute)))?.Value, progId, StringComparison.OrdinalIgnoreCase));
                    if (type == null)
                        throw new COMException($"Cannot create ActiveX component {progId}");
                    server = servers[progId] = (IRtdServer)Activator.CreateInstance(type);
                    server.ServerStart(this);
                }
                id = topicIds.Count + 1;
                topicIds[key] = id;
                Array strings = topics.Select(t => (object)Convert.ToString(t)).ToArray();
                bool getNewValues = true;
                topicValues[id] = server.ConnectData(id, ref strings, ref getNewValues);
            }
            return topicValues[id];
        }

        /// <summary>
        /// An RTD server has new values: they are fetched on the window's thread (or through the
        /// current synchronization context, or at once) and the sheets calculated again.
        /// </summary>
        public void UpdateNotify()
        {
            if (Window != null)
                Window.BeginInvoke((Action)Refresh);
            else if (SynchronizationContext.Current != null)
                SynchronizationContext.Current.Post(_ => Refresh(), null);
            else
                Refresh();
        }

        void Refresh()
        {
            lock (this)
            {
                refreshPending = Calculating;
                if (Calculating)
                    return;
                foreach (var server in servers.Values.ToList())
                {
                    int count = 0;
                    var data = server.RefreshData(ref count);
                    for (int i = 0; i < count; i++)
                        topicValues[Convert.ToInt32(data.GetValue(0, i))] = data.GetValue(1, i);
                }
            }
            Calculate();
        }

        public int HeartbeatInterval { get; set; }

        /// <summary>
        /// The server stops sending updates; the host keeps the values it has.
        /// </summary>
        public void Disconnect()
        {
        }
    }

    public class WorksheetFunction
    {
        readonly Application application;

        internal WorksheetFunction(Application application)
        {
            this.application = application;
        }

        public object RTD(string progID, object server = null, params object[] topics)
        {
            return application.Rtd(progID, topics);
        }
    }

    public class Workbooks : IEnumerable<Workbook>
    {
        readonly Application application;
        readonly List<Workbook> list = new List<Workbook>();

        internal Workbooks(Application application)
        {
            this.application = application;
        }

        public int Count => list.Count;

        /// <summary>
        /// By number from 1 or by name.
        /// </summary>
        public Workbook this[object index] => Sheets.Find(list, index, w => w.Name);

        /// <summary>
        /// A new active workbook "BookN" with one empty "Sheet1".
        /// </summary>
        public Workbook Add()
        {
            var workbook = new Workbook(application, "Book" + (list.Count + 1));
            list.Add(workbook);
            application.ActiveWorkbook = workbook;
            return workbook;
        }

        public IEnumerator<Workbook> GetEnumerator() => list.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    public class Workbook
    {
        internal Workbook(Application application, string name)
        {
            Application = application;
            Name = name;
            Worksheets = new Sheets(this);
            Worksheets.Add();
        }

        internal Application Application { get; }

        public string Name { get; }

        public Sheets Worksheets { get; }

        public Worksheet ActiveSheet { get; internal set; }
    }
}

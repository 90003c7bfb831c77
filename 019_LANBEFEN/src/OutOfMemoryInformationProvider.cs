using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Management;
using System.Text;

  /// <summary>
  /// Provides functionality to get the process information when the OutOfMemory exception is raised.
  /// </summary>
  public static class ProcessInfoProvider
  {
    #region Properties
    /// <summary>
    /// Running processes.
    /// </summary>
    static Dictionary<int, MyProcessInfo> processInfoDict;
    #endregion

    #region Public methods
    /// <summary>
    /// Returns the information about the exception and about the memory usage. 
    /// </summary>
    /// <param name="ex">Exception to show info about.</param>
    /// <returns>Exception and memory info.</returns>
    public static string GetMemoryInformation(Exception ex)
    {
      // Any failure while building the report is turned into a message string, so the
      // out-of-memory handler itself never throws.
      try
      {
      StringBuilder sb = new StringBuilder();
      sb.AppendLine("====== Exception: ======");
      sb.AppendLine(GetExceptionInfo(ex));
      sb.AppendLine(GetMemoryInformation());
      return sb.ToString();
    }
      catch (Exception e)
    {
        return "Cannot display process info due to the exception: " + e;
    }
  }

    /// <summary>
    /// Returns the information about the memory usage.
    /// </summary>
    /// <returns>Memory info.</returns>
    public static string GetMemoryInformation()
    {
      try
      {
      // The WMI query can fail; the old dictionary, or null, is then kept and command lines are
      // simply left out of the report.
      processInfoDict = GetRunningProcesses();
      }
      catch (Exception)
      {
        // do not throw here, in order to continue execution in other parts
        // show empty dictionary in this case
      }

      // Runs even when the WMI query fails, so the process and environment sections are still
      // reported.
      try
      {
      StringBuilder sb = new StringBuilder();

      sb.AppendLine("====== Current process info ======");
      sb.AppendLine(GetCurrentProcessInfo());
      sb.AppendLine("====== Environment ======");
      sb.AppendLine(GetEnvironmentInformation());
      sb.AppendLine("====== All processes ======");
      sb.AppendLine(GetProcessesInformation());
      return sb.ToString();
    }
      catch (Exception e)
    {
        return "Cannot display process info due to the exception: " + e;
    }
  }
    #endregion

    #region Private methods
    /// <summary>
    /// Returns the information about the currently running process.
    /// </summary>
    /// <returns>Current process' info.</returns>
    private static string GetCurrentProcessInfo()
    {
      // Extended output reads StartTime and PriorityClass, which can throw for protected
      // processes; for the current process they are readable.
      Process currProcess = Process.GetCurrentProcess();
      return GetProcessInformation(currProcess, true);
  }

    /// <summary>
    /// Returns the information about the failure.
    /// </summary>
    /// <param name="exception">The exception to show the information about.</param>
    /// <returns>Information about the given exception.</returns>
    private static string GetExceptionInfo(Exception exception)
    {
      // Returns empty for null, which also ends the recursion over inner exceptions.
      if (exception == null) { return string.Empty; }
      StringBuilder sb = new StringBuilder();
      if (!string.IsNullOrEmpty(exception.StackTrace))
      {
        sb.AppendLine(string.Format("Stack trace: {0}", exception.StackTrace));
      }
      if (!string.IsNullOrEmpty(exception.Message))
      {
        sb.AppendLine(string.Format("Message: {0}", exception.Message));
      }
      if (exception.InnerException != null)
      {
        sb.AppendLine("Inner exception:");
        // Recurses down the inner exception chain, so the deepest cause appears last.
        sb.AppendLine(GetExceptionInfo(exception.InnerException));
      }
      return sb.ToString();
    }

    /// <summary>
    /// Returns the information about the OS.
    /// </summary>
    /// <returns>Information about OS.</returns>
    private static string GetEnvironmentInformation()
    {
      StringBuilder sb = new StringBuilder();
      sb.AppendLine(string.Format("OS Version: {0}", Environment.OSVersion));
      sb.AppendLine(string.Format("ProcessorCount: {0}", Environment.ProcessorCount));
      return sb.ToString();
    }

    /// <summary>
    /// Returns the information about all running processes.
    /// </summary>
    /// <returns>Running processes' info.</returns>
    private static string GetProcessesInformation()
    {
      StringBuilder sb = new StringBuilder();
      // Only the short form is used here, because the extended properties can throw for other
      // users' processes.
      Process[] processes = Process.GetProcesses();
      foreach (Process process in processes)
      {
        sb.AppendLine(GetProcessInformation(process, false));
      }
      return sb.ToString();
    }

    /// <summary>
    /// Returns the information about the given process.
    /// </summary>
    /// <param name="process">Process to get information about.</param>
    /// <param name="isExtended">Specifies whether to show additional information.</param>
    /// <returns>Information about the given process.</returns>
    private static string GetProcessInformation(Process process, bool isExtended)
    {
      StringBuilder sb = new StringBuilder();
      sb.AppendLine("ProcessName:" + process.ProcessName);
      if (isExtended)
      {
      sb.AppendLine(string.Format("Start time: {0}, ID: {1}", process.StartTime, process.Id));
      sb.AppendLine(string.Format("    CPU time: {0}", process.TotalProcessorTime));
      sb.AppendLine(string.Format("    priority class: {0}  priority: {1}", process.PriorityClass, process.BasePriority));                 
      }
      // information about the memory usage
      sb.AppendLine(string.Format("    virtual memory:\t {0,15:0.00} KB", process.VirtualMemorySize64 / (1024.0)));      
      // Sizes are reported in KB: 2,097,152 bytes / 1024.0 gives 2048.00, right-aligned in 15
      // characters.
      sb.AppendLine(string.Format("    private memory:\t {0,15:0.00} KB", process.PrivateMemorySize64 / (1024.0)));    
      sb.AppendLine(string.Format("    physical memory:\t {0,15:0.00} KB", process.WorkingSet64 / (1024.0)));
      // display command line parameters
      string processCommandLine = string.Empty;
      // Command lines come from the WMI snapshot keyed by process id; a process started after the
      // snapshot gets no line.
      if (processInfoDict != null && processInfoDict.ContainsKey(process.Id))
      {
        processCommandLine = processInfoDict[process.Id].CommandLine;
      }
      if (!string.IsNullOrEmpty(processCommandLine))
      {
        sb.AppendLine(string.Format("    path with arguments\t: {0}", processCommandLine));
      }

      return sb.ToString();
    }

    /// <summary>
    /// Returns the dictionary with all the running processes.
    /// We can't simply use Process.GetProcesses() class and then access the CommandLine property, 
    /// because it doesn't give the extended information, like command line parameters. 
    /// </summary>
    /// <returns>Dictionary of running processes.</returns>
    private static Dictionary<int, MyProcessInfo> GetRunningProcesses()
    {
      // We need to use WMI to get the CommandLine of a process
      string[] selectedProperties = new string[] { "Name", "ProcessId", "Caption", "ExecutablePath", "CommandLine" };
      // Limiting the query to these columns keeps the WMI call smaller.
      SelectQuery selectQuery = new SelectQuery("Win32_Process", string.Empty, selectedProperties);
      ManagementScope scope = new ManagementScope(@"\\.\root\CIMV2");
      ManagementObjectSearcher seacher = new ManagementObjectSearcher(scope, selectQuery);
      
      ManagementObjectCollection processList = seacher.Get();
      Dictionary<int, MyProcessInfo> dict = new Dictionary<int, MyProcessInfo>();

      foreach (ManagementObject process in processList)
      {
        MyProcessInfo properties = new MyProcessInfo();


        if (process["Name"] != null) properties.Name = process["Name"].ToString();
        if (process["Caption"] != null) properties.Caption = process["Caption"].ToString();
        if (process["ExecutablePath"] != null) properties.ExecutablePath = process["ExecutablePath"].ToString();
        if (process["CommandLine"] != null) properties.CommandLine = process["CommandLine"].ToString();

        // Dictionary.Add throws on a repeated id; that exception is caught by
        // GetMemoryInformation.
        int processId = Convert.ToInt32(process["ProcessId"]);
        dict.Add(processId, properties);
      }
      return dict;
    }
    #endregion

  }

  /// <summary>
  /// Information about a process.
  /// </summary>
  public class MyProcessInfo
  {
    /// <summary>
    /// Empty defaults let readers skip null checks when WMI returns no value.
    /// </summary>
    public string CommandLine = string.Empty;
    public string Caption = string.Empty;
    public string ExecutablePath = string.Empty;    
    public string Name = string.Empty;
  }

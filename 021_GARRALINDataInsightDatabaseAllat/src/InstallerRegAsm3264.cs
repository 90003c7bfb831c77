using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.ComponentModel;
using System.Configuration.Install;
using System.Security.Permissions;
using System.Diagnostics;

namespace GARRALIN.DataInsight.Database.Allatia
{
     /// <summary>
     /// Registers the assembly for COM through regasm when the installation commits, and
     /// unregisters it on rollback.
     /// </summary>
     [System.ComponentModel.RunInstaller( true )]                                    // required to be installed at installation time after the MSI is copied
     public class InstallerRegAsm3264 : Installer
     {
          private System.ComponentModel.IContainer components;

          public  InstallerRegAsm3264()
          {
               InitializeComponent();
          }


          [SecurityPermission(SecurityAction.Demand)]
          public override void Commit(System.Collections.IDictionary savedState )    // after install-time files are copied and successfully executed
          {
               base.Commit( savedState );

               // regasm is taken from the running runtime's directory, so it matches the framework
               // version, and bitness, of the installer process.
               String regasmPath = RuntimeEnvironment.GetRuntimeDirectory() + "regasm.exe";
               String dllPath = System.Reflection.Assembly.GetExecutingAssembly().Location; 

               // The process is started without waiting, so Commit returns before registration
               // finishes and regasm's exit code is never checked.
               Process.Start(regasmPath, "/codebase \"" + dllPath + "\"" );          // codebase required so COM can find it even though it's in this MSI's directory, not the GAC
          }

          [SecurityPermission(SecurityAction.Demand)]
          public override void Install(System.Collections.IDictionary stateSaver)     // execute before files are copied and executed
          {  
               base.Install( stateSaver );
          }


          [SecurityPermission(SecurityAction.Demand)]
          public override void Rollback(System.Collections.IDictionary savedState)   // execute if failure occurs at any time after install-time copies and executes begin
          {
               base.Rollback( savedState );

               String regasmPath = RuntimeEnvironment.GetRuntimeDirectory() + "regasm.exe";
               String dllPath = System.Reflection.Assembly.GetExecutingAssembly().Location;

               // Unregistration likewise runs in the background, with no check of its result.
               Process.Start(regasmPath, "\"" + dllPath + "\" /unregister" );         // codebase not required to unregister
          }


          [SecurityPermission(SecurityAction.Demand)]
          public override void Uninstall(System.Collections.IDictionary stateSaver)   // execute when MSI is uninstalled
          {
               base.Uninstall( stateSaver );
          }

          #region Component Designer generated code
          
          /// <summary> 
          /// Required method for Designer support - do not modify 
          /// the contents of this method with the code editor.
          /// </summary>
          private void InitializeComponent()
          {
               components = new System.ComponentModel.Container();
          }
          
          /// <summary> 
          /// Clean up any resources being used.
          /// </summary>
          protected override void Dispose( bool disposing )
          {
               if( disposing )
               {
                    if(components != null)
                    {
                         components.Dispose();
                    }
               }
               base.Dispose( disposing );
          }
          #endregion
     }
}

namespace WirelessPlugIn.Properties
{
	[global::System.Diagnostics.DebuggerNonUserCode()]
	[global::System.CodeDom.Compiler.GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
	internal class Resources
	{
		private static global::System.Resources.ResourceManager resourceMan;

		private static global::System.Globalization.CultureInfo resourceCulture;

		[global::System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
		internal Resources()
		{
		}

		[global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		internal static global::System.Resources.ResourceManager ResourceManager
		{
			get
			{
				if (object.ReferenceEquals(resourceMan, null))
				{
					global::System.Resources.ResourceManager resourceManager = new global::System.Resources.ResourceManager("WirelessPlugIn.Properties.Resources", typeof(Resources).Assembly);
					resourceMan = resourceManager;
				}
				return resourceMan;
			}
		}

		[global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		internal static global::System.Globalization.CultureInfo Culture
		{
			get
			{
				return resourceCulture;
			}
			set
			{
				resourceCulture = value;
			}
		}

		internal static global::System.Drawing.Bitmap Alarms_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Alarms_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Config_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Config_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap GroupName_AP_unselect
		{
			get
			{
				object obj = ResourceManager.GetObject("GroupName_AP_unselect", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap GroupName_AP_unselect1
		{
			get
			{
				object obj = ResourceManager.GetObject("GroupName_AP_unselect1", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap GroupName_Client_unselect
		{
			get
			{
				object obj = ResourceManager.GetObject("GroupName_Client_unselect", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap GroupName_Global_unselect
		{
			get
			{
				object obj = ResourceManager.GetObject("GroupName_Global_unselect", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap GroupName_Switch_unselect
		{
			get
			{
				object obj = ResourceManager.GetObject("GroupName_Switch_unselect", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap GroupName_Switch_unselect1
		{
			get
			{
				object obj = ResourceManager.GetObject("GroupName_Switch_unselect1", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap mark
		{
			get
			{
				object obj = ResourceManager.GetObject("mark", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap mark1
		{
			get
			{
				object obj = ResourceManager.GetObject("mark1", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Monitor_Down
		{
			get
			{
				object obj = ResourceManager.GetObject("Monitor_Down", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Monitor_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Monitor_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Monitor_Normal1
		{
			get
			{
				object obj = ResourceManager.GetObject("Monitor_Normal1", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Report_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Report_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap SeparateLine
		{
			get
			{
				object obj = ResourceManager.GetObject("SeparateLine", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap SeparateLine1
		{
			get
			{
				object obj = ResourceManager.GetObject("SeparateLine1", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap SeparateLine2
		{
			get
			{
				object obj = ResourceManager.GetObject("SeparateLine2", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Sub_AllAPStatus_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Sub_AllAPStatus_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Sub_APCount_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Sub_APCount_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Sub_AssociatedClientStatus_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Sub_AssociatedClientStatus_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Sub_ClientCount_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Sub_ClientCount_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Sub_DownloadFiletoSwitch_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Sub_DownloadFiletoSwitch_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Sub_DownloadSoftwaretoAP_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Sub_DownloadSoftwaretoAP_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Sub_global_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Sub_global_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Sub_global_Normal1
		{
			get
			{
				object obj = ResourceManager.GetObject("Sub_global_Normal1", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Sub_ManagedAPStatus_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Sub_ManagedAPStatus_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Sub_Menu_BG
		{
			get
			{
				object obj = ResourceManager.GetObject("Sub_Menu_BG", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Sub_Menu_BG1
		{
			get
			{
				object obj = ResourceManager.GetObject("Sub_Menu_BG1", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Sub_SaveChanges_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Sub_SaveChanges_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Sub_SwitchStatus_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Sub_SwitchStatus_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Tool_Normal
		{
			get
			{
				object obj = ResourceManager.GetObject("Tool_Normal", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Tool_Normal1
		{
			get
			{
				object obj = ResourceManager.GetObject("Tool_Normal1", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}

		internal static global::System.Drawing.Bitmap Tool_Normal2
		{
			get
			{
				object obj = ResourceManager.GetObject("Tool_Normal2", resourceCulture);
				return (global::System.Drawing.Bitmap)obj;
			}
		}
	}
}

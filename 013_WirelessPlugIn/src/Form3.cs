/*
 * Runs the main window's two-level button menu: a top row switches between a Monitor and a Tool
 * row of sub-option buttons, and each sub-option swaps its bitmaps and loads a matching view into
 * the right pane of splitContainer1. Two string fields hold the pressed top button and the pressed
 * sub-option. Every MouseDown handler first reads the old value to redraw the previous button as
 * normal, then stores its own value; every MouseLeave handler reads it to pick the pressed or
 * normal bitmap. Clicking a device-tree node also replaces the right pane, without touching either
 * field.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace WirelessPlugIn
{
    public partial class Form3 : Form
    {
        #region IACS Machine Concept Area
        /// <summary>
        /// Holds the pressed top-row button as "ConfigurationDown", "MonitorDown" or "ToolDown". It
        /// stays empty until one of those three buttons is pressed, and while it is empty every
        /// top-row MouseLeave handler takes its else branch and draws the normal bitmap.
        /// </summary>
        private string currentMenuStatus = ""; //Configuration Monitor Tool
        /// <summary>
        /// Holds the pressed sub-option for both rows. Monitor values end in "Down" (for example
        /// "ApCountDown"), while Tool values are the bare names "DownLoadFileToSwitch",
        /// "DownLoadFileToAP" and "SaveChanges". Handlers compare against these exact strings, so a
        /// new value must be added to every if-chain that should reset it, NoToolSelected included.
        /// </summary>
        private string currentToolStatus = ""; //Switch Status, AP Status, Client Status,...

        //保存進入此form前的鼠標狀態
        //Save the cursor state before entering the form
        private Cursor oldCursor;
        #endregion

        /// <summary>
        /// Form constructor
        /// </summary>
        public Form3()
        {
            //將此鼠標狀態保存在“Old Cursor”變量中
            oldCursor= this.Cursor;
            //Initial the ui component
            InitializeComponent();

            // Replaces the designer's Monitor bitmap with the pressed one so the window opens with
            // Monitor drawn as the active top button. It has to follow InitializeComponent, which
            // is what creates the Monitor button.
            this.Monitor.Image = Image.FromFile("image/Monitor_Down.bmp");
            // The Monitor and Tool rows share coordinates: Global and DownLoadFileToSwitch both
            // sit at 0,30, and SwitchStatus and DownLoadFileToAP both sit at 82,30. For that
            // reason one row is shown and the other hidden here, and every top-row switch does the
            // same.
            ShowMonitor();
            HideTool();
            // Expands both category nodes so the device nodes under Switch and Access Point are
            // visible from the start.
            treeView2.ExpandAll();
        }
        /// <summary>
        /// Marks Configuration as the pressed top button and redraws the other two as normal.
        /// Unlike Monitor_MouseDown and Tool_MouseDown, it does not change which sub-option row is
        /// visible, does not reset the pressed sub-option and leaves the right pane as it is.
        /// </summary>
        private void Configuration_MouseDown(object sender, MouseEventArgs e)
        {
            currentMenuStatus = "ConfigurationDown";
            Configuration.Image = Image.FromFile("image/Config_Down.bmp");
            this.Monitor.Image = Image.FromFile("image/Monitor_Normal.bmp");
            this.Tool.Image = Image.FromFile("image/Tool_Normal.bmp");
        }

        /// <summary>
        /// MouseHover fires after the pointer rests on the button, not when it enters. This handler
        /// always shows the hover bitmap and hand cursor, even on the pressed button; the matching
        /// MouseLeave handler then restores the right bitmap.
        /// </summary>
        private void Configuration_MouseHover(object sender, EventArgs e)
        {
            Configuration.Image = Image.FromFile("image/Config_Over.bmp");
            this.Cursor = System.Windows.Forms.Cursors.Hand;
        }

        /// <summary>
        /// Picks the bitmap from currentMenuStatus: pressed if Configuration is the active top
        /// button, normal otherwise. It also puts back the cursor saved in the constructor.
        /// </summary>
        private void Configuration_MouseLeave(object sender, EventArgs e)
        {
            if (currentMenuStatus == "ConfigurationDown")
            {
                Configuration.Image = Image.FromFile("image/Config_Down.bmp");
            }
            else
            {
                Configuration.Image = Image.FromFile("image/Config_Normal.bmp");
            }
            this.Cursor = oldCursor;
        }

        /// <summary>
        /// Switching to Monitor redraws the three top bitmaps first, then swaps the rows. The right
        /// pane keeps whatever view was last loaded until a sub-option or tree node is clicked.
        /// </summary>
        private void Monitor_MouseDown(object sender, MouseEventArgs e)
        {
            currentMenuStatus = "MonitorDown";
            this.Monitor.Image = Image.FromFile("image/Monitor_Down.bmp");
            Configuration.Image = Image.FromFile("image/Config_Normal.bmp");
            this.Tool.Image = Image.FromFile("image/Tool_Normal.bmp");
            ShowMonitor();
            HideTool();
            // Redraws the previously pressed sub-option as normal, because after the row swap it
            // may be hidden or in the other row. currentToolStatus keeps its old value.
            NoToolSelected();
        }

        private void Monitor_MouseHover(object sender, EventArgs e)
        {
            this.Monitor.Image = Image.FromFile("image/Monitor_Over.bmp");
            this.Cursor = System.Windows.Forms.Cursors.Hand;
        }
        private void Monitor_MouseLeave(object sender, EventArgs e)
        {
            if (currentMenuStatus == "MonitorDown")
            {
                this.Monitor.Image = Image.FromFile("image/Monitor_Down.bmp");
            }
            else
            {
                this.Monitor.Image = Image.FromFile("image/Monitor_Normal.bmp");
            }
            this.Cursor = oldCursor;
        }

        /// <summary>
        /// Mirror of Monitor_MouseDown: it shows the Tool row and hides the Monitor row before
        /// clearing the sub-option highlight.
        /// </summary>
        private void Tool_MouseDown(object sender, MouseEventArgs e)
        {
            currentMenuStatus = "ToolDown";
            this.Tool.Image = Image.FromFile("image/Tool_Down.bmp");
            Configuration.Image = Image.FromFile("image/Config_Normal.bmp");
            this.Monitor.Image = Image.FromFile("image/Monitor_Normal.bmp");
            // ShowTool also moves SaveChanges and its separator against the right edge of panel2,
            // because the designer places them for a form 1043 pixels wide.
            ShowTool();
            HideMonitor();
            NoToolSelected();
        }

        private void Tool_MouseHover(object sender, EventArgs e)
        {
            this.Tool.Image = Image.FromFile("image/Tool_Over.bmp");
            this.Cursor = System.Windows.Forms.Cursors.Hand;
        }
        private void Tool_MouseLeave(object sender, EventArgs e)
        {
            if (currentMenuStatus == "ToolDown")
            {
                this.Tool.Image = Image.FromFile("image/Tool_Down.bmp");
            }
            else
            {
                this.Tool.Image = Image.FromFile("image/Tool_Normal.bmp");
            }
            this.Cursor = oldCursor;
        }
        #region Monitor Sub-OptionGlobal
        /// <summary>
        /// Every sub-option MouseDown follows the same steps. The if-chain reads the old
        /// currentToolStatus and redraws that button and its group bar as normal; then the new
        /// status is stored, the pressed bitmaps are drawn and the right pane is refilled. The
        /// chain must run before the assignment because it reads the value being replaced. Pressing
        /// the same button again matches no branch, so only its own bitmaps are reloaded and a
        /// fresh view replaces the current one.
        /// </summary>
        private void Global_MouseDown(object sender, MouseEventArgs e)
        {
            if (currentToolStatus == "SwitchStatusDown")
            {
                SwitchStatus.Image = Image.FromFile("image/Sub_SwitchStatus_Normal.bmp");
                GroupSwitch.Image = Image.FromFile("image/GroupName_Switch_unselect.bmp");
            }
            else if (currentToolStatus == "ApCountDown")
            {
                ApCount.Image = Image.FromFile("image/Sub_APCount_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "AllAPStatusDown")
            {
                AllAPStatus.Image = Image.FromFile("image/Sub_AllAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ManagedAPStatusDown")
            {
                ManagedAPStatus.Image = Image.FromFile("image/Sub_ManagedAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ClientCountDown")
            {
                ClientCount.Image = Image.FromFile("image/Sub_ClientCount_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            else if (currentToolStatus == "AssociatedClientStatusDown")
            {
                AssociatedClientStatus.Image = Image.FromFile("image/Sub_AssociatedClientStatus_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            // "GlobalDown" is also the value Global_MouseLeave and NoToolSelected test for.
            currentToolStatus = "GlobalDown";
            Global.Image = Image.FromFile("image/Sub_global_Down.bmp");
            GroupGlobal.Image = Image.FromFile("image/GroupName_Global_select.bmp");
            //show specific 擁有Global Devices Status 剖
            splitContainer1.Panel2.Controls.Clear();
            // The pane was just emptied by Controls.Clear. The new view joins it by having its
            // Parent set and fills it through DockStyle.Fill. GlobalOne and APList are the only
            // views in this class whose constructors receive this form.
            WirelessPlugIn.Monitor.GlobalOne conShow = new WirelessPlugIn.Monitor.GlobalOne(this);
            conShow.Parent = this.splitContainer1.Panel2;
            conShow.Dock = DockStyle.Fill;
            conShow.Show();
        }

        private void Global_MouseHover(object sender, EventArgs e)
        {
            Global.Image = Image.FromFile("image/Sub_global_Over.bmp");
            this.Cursor = System.Windows.Forms.Cursors.Hand;
        }

        /// <summary>
        /// Global is the only button on the GroupGlobal bar, so this handler can set that bar
        /// either way without disturbing another selection.
        /// </summary>
        private void Global_MouseLeave(object sender, EventArgs e)
        {
            if (currentToolStatus == "GlobalDown")
            {
                Global.Image = Image.FromFile("image/Sub_Global_Down.bmp");
                GroupGlobal.Image = Image.FromFile("image/GroupName_Global_select.bmp");
            }
            else
            {
                Global.Image = Image.FromFile("image/Sub_Global_Normal.bmp");
                GroupGlobal.Image = Image.FromFile("image/GroupName_Global_unselect.bmp");
            }
            this.Cursor =oldCursor;
        }
        #endregion Monitor Sub-OptionGlobal

        #region Monitor Sub-OptionSwitch Status
        /// <summary>
        /// Same steps as Global_MouseDown. The chain has a branch for every other Monitor option
        /// and none for Tool values, because NoToolSelected already redrew those when the rows were
        /// switched.
        /// </summary>
        private void SwitchStatus_MouseDown(object sender, MouseEventArgs e)
        {
            if (currentToolStatus == "GlobalDown")
            {
                Global.Image = Image.FromFile("image/Sub_Global_Normal.bmp");
                GroupGlobal.Image = Image.FromFile("image/GroupName_Global_unselect.bmp");
            }
            else if (currentToolStatus == "ApCountDown")
            {
                ApCount.Image = Image.FromFile("image/Sub_APCount_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "AllAPStatusDown")
            {
                AllAPStatus.Image = Image.FromFile("image/Sub_AllAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ManagedAPStatusDown")
            {
                ManagedAPStatus.Image = Image.FromFile("image/Sub_ManagedAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ClientCountDown")
            {
                ClientCount.Image = Image.FromFile("image/Sub_ClientCount_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            else if (currentToolStatus == "AssociatedClientStatusDown")
            {
                AssociatedClientStatus.Image = Image.FromFile("image/Sub_AssociatedClientStatus_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            currentToolStatus = "SwitchStatusDown";
            SwitchStatus.Image = Image.FromFile("image/Sub_SwitchStatus_Down.bmp");
            GroupSwitch.Image = Image.FromFile("image/GroupName_Switch_select.bmp");
            //show specific 擁有Switch Status剖
            splitContainer1.Panel2.Controls.Clear();
            // SwitchStatusOne takes no arguments, unlike the SwitchStatusTree views created from
            // the device tree.
            WirelessPlugIn.Monitor.SwitchStatusOne conShow = new WirelessPlugIn.Monitor.SwitchStatusOne();
            conShow.Parent = this.splitContainer1.Panel2;
            conShow.Dock = DockStyle.Fill;
            conShow.Show();
        }

        private void SwitchStatus_MouseHover(object sender, EventArgs e)
        {
            SwitchStatus.Image = Image.FromFile("image/Sub_SwitchStatus_Over.bmp");
            this.Cursor = System.Windows.Forms.Cursors.Hand;
        }

        private void SwitchStatus_MouseLeave(object sender, EventArgs e)
        {
            if (currentToolStatus == "SwitchStatusDown")
            {
                SwitchStatus.Image = Image.FromFile("image/Sub_SwitchStatus_Down.bmp");
                GroupSwitch.Image = Image.FromFile("image/GroupName_Switch_select.bmp");
            }
            else
            {
                SwitchStatus.Image = Image.FromFile("image/Sub_SwitchStatus_Normal.bmp");
                GroupSwitch.Image = Image.FromFile("image/GroupName_Switch_unselect.bmp");
            }
            this.Cursor = oldCursor;
        }
        #endregion Monitor Sub-OptionSwitch Status

        #region Monitor Sub-OptionAP Count
        /// <summary>
        /// ApCount, AllAPStatus and ManagedAPStatus share the GroupAP bar. Moving from
        /// AllAPStatusDown to ApCount, for example, makes the chain draw AllAPStatus normal and
        /// GroupAP unselected; the lines after the chain then draw ApCount pressed and GroupAP
        /// selected, so the shared bar ends selected.
        /// </summary>
        private void ApCount_MouseDown(object sender, MouseEventArgs e)
        {
            if (currentToolStatus == "GlobalDown")
            {
                Global.Image = Image.FromFile("image/Sub_Global_Normal.bmp");
                GroupGlobal.Image = Image.FromFile("image/GroupName_Global_unselect.bmp");
            }
            else if (currentToolStatus == "SwitchStatusDown")
            {
                SwitchStatus.Image = Image.FromFile("image/Sub_SwitchStatus_Normal.bmp");
                GroupSwitch.Image = Image.FromFile("image/GroupName_Switch_unselect.bmp");
            }
            else if (currentToolStatus == "AllAPStatusDown")
            {
                AllAPStatus.Image = Image.FromFile("image/Sub_AllAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ManagedAPStatusDown")
            {
                ManagedAPStatus.Image = Image.FromFile("image/Sub_ManagedAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ClientCountDown")
            {
                ClientCount.Image = Image.FromFile("image/Sub_ClientCount_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            else if (currentToolStatus == "AssociatedClientStatusDown")
            {
                AssociatedClientStatus.Image = Image.FromFile("image/Sub_AssociatedClientStatus_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            currentToolStatus = "ApCountDown";
            ApCount.Image = Image.FromFile("image/Sub_ApCount_Down.bmp");
            GroupAP.Image = Image.FromFile("image/GroupName_AP_select.bmp");
            //show specific 擁有ApCount剖
            splitContainer1.Panel2.Controls.Clear();
            // The AP count view is APCountPieChart, built without arguments.
            WirelessPlugIn.Monitor.APCountPieChart conShow = new WirelessPlugIn.Monitor.APCountPieChart();
            conShow.Parent = this.splitContainer1.Panel2;
            conShow.Dock = DockStyle.Fill;
            conShow.Show();
        }

        private void ApCount_MouseHover(object sender, EventArgs e)
        {
            ApCount.Image = Image.FromFile("image/Sub_ApCount_Over.bmp");
            this.Cursor = System.Windows.Forms.Cursors.Hand;
        }

        private void ApCount_MouseLeave(object sender, EventArgs e)
        {
            if (currentToolStatus == "ApCountDown")
            {
                ApCount.Image = Image.FromFile("image/Sub_ApCount_Down.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_select.bmp");
            }
            else
            {
                ApCount.Image = Image.FromFile("image/Sub_ApCount_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            this.Cursor = oldCursor;
        }
        #endregion Monitor Sub-OptionAP Count

        #region Monitor All AP Status
        /// <summary>
        /// Same steps again. The pressed bitmap and the GroupAP selection are applied after the
        /// chain, so the shared AP bar ends selected even when the previous option was on it.
        /// </summary>
        private void AllAPStatus_MouseDown(object sender, MouseEventArgs e)
        {
            if (currentToolStatus == "GlobalDown")
            {
                Global.Image = Image.FromFile("image/Sub_Global_Normal.bmp");
                GroupGlobal.Image = Image.FromFile("image/GroupName_Global_unselect.bmp");
            }
            else if (currentToolStatus == "SwitchStatusDown")
            {
                SwitchStatus.Image = Image.FromFile("image/Sub_SwitchStatus_Normal.bmp");
                GroupSwitch.Image = Image.FromFile("image/GroupName_Switch_unselect.bmp");
            }
            else if (currentToolStatus == "ApCountDown")
            {
                ApCount.Image = Image.FromFile("image/Sub_APCount_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ManagedAPStatusDown")
            {
                ManagedAPStatus.Image = Image.FromFile("image/Sub_ManagedAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ClientCountDown")
            {
                ClientCount.Image = Image.FromFile("image/Sub_ClientCount_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            else if (currentToolStatus == "AssociatedClientStatusDown")
            {
                AssociatedClientStatus.Image = Image.FromFile("image/Sub_AssociatedClientStatus_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            currentToolStatus = "AllAPStatusDown";
            AllAPStatus.Image = Image.FromFile("image/Sub_AllAPStatus_Down.bmp");
            GroupAP.Image = Image.FromFile("image/GroupName_AP_select.bmp");
            //show specific 擁有 All AP Status剖
            splitContainer1.Panel2.Controls.Clear();
            // Inside this class the bare name AllAPStatus means the button field, so the view type
            // needs its full namespace. The tree's Access Point node loads this same parameterless
            // view, and the DWL-8600AP node loads the overload that takes the node text.
            WirelessPlugIn.Monitor.AllAPStatus conShow = new WirelessPlugIn.Monitor.AllAPStatus();
            conShow.Parent = this.splitContainer1.Panel2;
            conShow.Dock = DockStyle.Fill;
            conShow.Show();
        }

        private void AllAPStatus_MouseHover(object sender, EventArgs e)
        {
            AllAPStatus.Image = Image.FromFile("image/Sub_AllAPStatus_Over.bmp");
            this.Cursor = System.Windows.Forms.Cursors.Hand;
        }

        private void AllAPStatus_MouseLeave(object sender, EventArgs e)
        {
            if (currentToolStatus == "AllAPStatusDown")
            {
                AllAPStatus.Image = Image.FromFile("image/Sub_AllAPStatus_Down.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_select.bmp");
            }
            else
            {
                AllAPStatus.Image = Image.FromFile("image/Sub_AllAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            this.Cursor = oldCursor;
        }
        #endregion Monitor All AP Status

        #region Monitor Managed AP Status
        /// <summary>
        /// Same steps as the other Monitor options, with the shared GroupAP bar ending selected.
        /// </summary>
        private void ManagedAPStatus_MouseDown(object sender, MouseEventArgs e)
        {
            if (currentToolStatus == "GlobalDown")
            {
                Global.Image = Image.FromFile("image/Sub_Global_Normal.bmp");
                GroupGlobal.Image = Image.FromFile("image/GroupName_Global_unselect.bmp");
            }
            else if (currentToolStatus == "SwitchStatusDown")
            {
                SwitchStatus.Image = Image.FromFile("image/Sub_SwitchStatus_Normal.bmp");
                GroupSwitch.Image = Image.FromFile("image/GroupName_Switch_unselect.bmp");
            }
            else if (currentToolStatus == "ApCountDown")
            {
                ApCount.Image = Image.FromFile("image/Sub_APCount_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            
            }
            else if (currentToolStatus == "AllAPStatusDown")
            {
                AllAPStatus.Image = Image.FromFile("image/Sub_AllAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ClientCountDown")
            {
                ClientCount.Image = Image.FromFile("image/Sub_ClientCount_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            else if (currentToolStatus == "AssociatedClientStatusDown")
            {
                AssociatedClientStatus.Image = Image.FromFile("image/Sub_AssociatedClientStatus_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            currentToolStatus = "ManagedAPStatusDown";
            ManagedAPStatus.Image = Image.FromFile("image/Sub_ManagedAPStatus_Down.bmp");
            GroupAP.Image = Image.FromFile("image/GroupName_AP_select.bmp");
            //show specific 擁有 Managed AP Status剖
            splitContainer1.Panel2.Controls.Clear();
            // Full qualification is needed because ManagedAPStatus alone refers to the button
            // field of that name.
            WirelessPlugIn.Monitor.ManagedAPStatus conShow = new WirelessPlugIn.Monitor.ManagedAPStatus();
            conShow.Parent = this.splitContainer1.Panel2;
            conShow.Dock = DockStyle.Fill;
            conShow.Show();
        }
        private void ManagedAPStatus_MouseHover(object sender, EventArgs e)
        {
            ManagedAPStatus.Image = Image.FromFile("image/Sub_ManagedAPStatus_Over.bmp");
            this.Cursor = System.Windows.Forms.Cursors.Hand;
        }
        private void ManagedAPStatus_MouseLeave(object sender, EventArgs e)
        {
            if (currentToolStatus == "ManagedAPStatusDown")
            {
                ManagedAPStatus.Image = Image.FromFile("image/Sub_ManagedAPStatus_Down.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_select.bmp");
            }
            else
            {
                ManagedAPStatus.Image = Image.FromFile("image/Sub_ManagedAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            this.Cursor = oldCursor;
        }
        #endregion Monitor Managed AP Status

        #region Monitor Client Count
        /// <summary>
        /// ClientCount shares the GroupClient bar with AssociatedClientStatus. Switching from that
        /// option draws GroupClient unselected in the chain and selected again below.
        /// </summary>
        private void ClientCount_MouseDown(object sender, MouseEventArgs e)
        {
            if (currentToolStatus == "GlobalDown")
            {
                Global.Image = Image.FromFile("image/Sub_Global_Normal.bmp");
                GroupGlobal.Image = Image.FromFile("image/GroupName_Global_unselect.bmp");
            }
            else if (currentToolStatus == "SwitchStatusDown")
            {
                SwitchStatus.Image = Image.FromFile("image/Sub_SwitchStatus_Normal.bmp");
                GroupSwitch.Image = Image.FromFile("image/GroupName_Switch_unselect.bmp");
            }
            else if (currentToolStatus == "ApCountDown")
            {
                ApCount.Image = Image.FromFile("image/Sub_APCount_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            
            }
            else if (currentToolStatus == "AllAPStatusDown")
            {
                AllAPStatus.Image = Image.FromFile("image/Sub_AllAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ManagedAPStatusDown")
            {
                ManagedAPStatus.Image = Image.FromFile("image/Sub_ManagedAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "AssociatedClientStatusDown")
            {
                AssociatedClientStatus.Image = Image.FromFile("image/Sub_AssociatedClientStatus_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            currentToolStatus = "ClientCountDown";
            ClientCount.Image = Image.FromFile("image/Sub_ClientCount_Down.bmp");
            GroupClient.Image = Image.FromFile("image/GroupName_Client_select.bmp");
            //show specific 擁有Client Count剖
            splitContainer1.Panel2.Controls.Clear();
            // The client count view is ClientBySwitchPieChart, built without arguments.
            WirelessPlugIn.Monitor.ClientBySwitchPieChart conShow = new WirelessPlugIn.Monitor.ClientBySwitchPieChart();
            conShow.Parent = this.splitContainer1.Panel2;
            conShow.Dock = DockStyle.Fill;
            conShow.Show();
        }

        private void ClientCount_MouseHover(object sender, EventArgs e)
        {
            ClientCount.Image = Image.FromFile("image/Sub_ClientCount_Over.bmp");
            this.Cursor = System.Windows.Forms.Cursors.Hand;
        }

        private void ClientCount_MouseLeave(object sender, EventArgs e)
        {
            if (currentToolStatus == "ClientCountDown")
            {
                ClientCount.Image = Image.FromFile("image/Sub_ClientCount_Down.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_select.bmp");
            }
            else
            {
                ClientCount.Image = Image.FromFile("image/Sub_ClientCount_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            this.Cursor = oldCursor;
        }
        #endregion Monitor Client Count

        #region Associated Client Status
        /// <summary>
        /// Last Monitor option. It uses the same steps, and GroupClient ends selected.
        /// </summary>
        private void AssociatedClientStatus_MouseDown(object sender, MouseEventArgs e)
        {
            if (currentToolStatus == "GlobalDown")
            {
                Global.Image = Image.FromFile("image/Sub_Global_Normal.bmp");
                GroupGlobal.Image = Image.FromFile("image/GroupName_Global_unselect.bmp");
            }
            else if (currentToolStatus == "SwitchStatusDown")
            {
                SwitchStatus.Image = Image.FromFile("image/Sub_SwitchStatus_Normal.bmp");
                GroupSwitch.Image = Image.FromFile("image/GroupName_Switch_unselect.bmp");
            }
            else if (currentToolStatus == "ApCountDown")
            {
                ApCount.Image = Image.FromFile("image/Sub_APCount_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            
            }
            else if (currentToolStatus == "AllAPStatusDown")
            {
                AllAPStatus.Image = Image.FromFile("image/Sub_AllAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ManagedAPStatusDown")
            {
                ManagedAPStatus.Image = Image.FromFile("image/Sub_ManagedAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ClientCountDown")
            {
                ClientCount.Image = Image.FromFile("image/Sub_ClientCount_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            currentToolStatus = "AssociatedClientStatusDown";
            AssociatedClientStatus.Image = Image.FromFile("image/Sub_AssociatedClientStatus_Down.bmp");
            GroupClient.Image = Image.FromFile("image/GroupName_Client_select.bmp");
            //show specific 擁有AssociatedClientStatus剖
            splitContainer1.Panel2.Controls.Clear();
            // As with the other views that share a name with a button field, the namespace tells
            // the view type apart from the AssociatedClientStatus button.
            WirelessPlugIn.Monitor.AssociatedClientStatus conShow = new WirelessPlugIn.Monitor.AssociatedClientStatus();
            conShow.Parent = this.splitContainer1.Panel2;
            conShow.Dock = DockStyle.Fill;
            conShow.Show();
        }

        private void AssociatedClientStatus_MouseHover(object sender, EventArgs e)
        {
            AssociatedClientStatus.Image = Image.FromFile("image/Sub_AssociatedClientStatus_Over.bmp");
            this.Cursor = System.Windows.Forms.Cursors.Hand;
        }

        private void AssociatedClientStatus_MouseLeave(object sender, EventArgs e)
        {
            if (currentToolStatus == "AssociatedClientStatusDown")
            {
                AssociatedClientStatus.Image = Image.FromFile("image/Sub_AssociatedClientStatus_Down.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_select.bmp");
            }
            else
            {
                AssociatedClientStatus.Image = Image.FromFile("image/Sub_AssociatedClientStatus_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            this.Cursor = oldCursor;
        }
        #endregion Associated Client Status

        /// <summary>
        /// Makes all fifteen parts of the Monitor row visible: seven buttons, four separators and
        /// four group bars. HideMonitor must list the same controls, or a part would stay drawn
        /// over the Tool row at the same coordinates.
        /// </summary>
        private void ShowMonitor()
        {
            Global.Visible = true;
            SwitchStatus.Visible = true;
            ApCount.Visible = true;
            AllAPStatus.Visible = true;
            ManagedAPStatus.Visible = true;
            ClientCount.Visible = true;
            AssociatedClientStatus.Visible = true;
            GlobalSeparate.Visible = true;
            SwitchSeparate.Visible = true;
            APSeparate.Visible = true;
            ClientSeparate.Visible = true;
            GroupGlobal.Visible = true;
            GroupSwitch.Visible = true;
            GroupAP.Visible = true;
            GroupClient.Visible = true;
        }

        /// <summary>
        /// Exact inverse of ShowMonitor. panel3 under the group bars is not touched, so in Tool
        /// mode the strip at Y 90 stays as a plain band.
        /// </summary>
        private void HideMonitor()
        {
            Global.Visible = false;
            SwitchStatus.Visible = false;
            ApCount.Visible = false;
            AllAPStatus.Visible = false;
            ManagedAPStatus.Visible = false;
            ClientCount.Visible = false;
            AssociatedClientStatus.Visible = false;
            GlobalSeparate.Visible = false;
            SwitchSeparate.Visible = false;
            APSeparate.Visible = false;
            ClientSeparate.Visible = false;
            GroupGlobal.Visible = false;
            GroupSwitch.Visible = false;
            GroupAP.Visible = false;
            GroupClient.Visible = false;
        }

        /// <summary>
        /// Shows the six Tool-row parts, then pins SaveChanges and its separator to the right end
        /// of the sub-menu strip.
        /// </summary>
        private void ShowTool()
        {
            DownLoadFileToAP.Visible = true;
            DownLoadFileToSwitch.Visible = true;
            DownLoadSwitchSeparate.Visible = true;
            DownLoadAPSeparate.Visible = true;
            saveSeparate.Visible = true;
            SaveChanges.Visible = true;
            // Worked example: with panel2 1043 pixels wide, the separator goes to X 961 and the
            // 80-pixel button to X 963, which are the designer's own values; at 1280 they become
            // 1198 and 1200. The separator is a child of the form, where Y 30 is the top of
            // panel2. SaveChanges is a child of panel2, so q keeps Y 0 and the button sits at the
            // top of that panel.
            Point p = new Point();
            Point q = new Point();
            p.X = panel2.Width - 80 - 2;
            p.Y = 30;
            q.X = panel2.Width - 80 ;
            p.Y = 30;
            saveSeparate.Location = p;
            SaveChanges.Location = q;
        }

        /// <summary>
        /// Hides the same six controls ShowTool shows. It changes neither currentToolStatus nor the
        /// right pane.
        /// </summary>
        private void HideTool()
        {
            DownLoadFileToAP.Visible = false;
            DownLoadFileToSwitch.Visible = false;
            DownLoadSwitchSeparate.Visible = false;
            DownLoadAPSeparate.Visible = false;
            saveSeparate.Visible = false;
            SaveChanges.Visible = false;
        }

        #region Tool Download File To Switch
        /// <summary>
        /// Tool-row version of the selection steps. The chain only needs the other two Tool values,
        /// since NoToolSelected redrew any Monitor value when Tool was pressed. Tool buttons have
        /// no group bars, so only button bitmaps change.
        /// </summary>
        private void DownLoadFileToSwitch_MouseDown(object sender, MouseEventArgs e)
        {

            if (currentToolStatus == "DownLoadFileToAP")
            {
                DownLoadFileToAP.Image = Image.FromFile("image/Sub_DownloadSoftwaretoAP_Normal.bmp");
            }
            else if (currentToolStatus == "SaveChanges")
            {
                SaveChanges.Image = Image.FromFile("image/Sub_SaveChanges_Normal.bmp");
            }

            currentToolStatus = "DownLoadFileToSwitch";
            DownLoadFileToSwitch.Image = Image.FromFile("image/Sub_DownloadFiletoSwitch_Down.bmp");
            //show specific 擁有DownLoadFiletoSwitch剖
            splitContainer1.Panel2.Controls.Clear();
            // The download-to-switch view is Tool.Switch, built without arguments.
            WirelessPlugIn.Tool.Switch conShow = new WirelessPlugIn.Tool.Switch();
            conShow.Parent = this.splitContainer1.Panel2;
            conShow.Dock = DockStyle.Fill;
            conShow.Show();
        }

        private void DownLoadFileToSwitch_MouseHover(object sender, EventArgs e)
        {
            DownLoadFileToSwitch.Image = Image.FromFile("image/Sub_DownloadFiletoSwitch_Over.bmp");
            this.Cursor = System.Windows.Forms.Cursors.Hand;
        }

        private void DownLoadFileToSwitch_MouseLeave(object sender, EventArgs e)
        {
            if (currentToolStatus == "DownLoadFileToSwitch")
            {
                DownLoadFileToSwitch.Image = Image.FromFile("image/Sub_DownloadFiletoSwitch_Down.bmp");
            }
            else
            {
                DownLoadFileToSwitch.Image = Image.FromFile("image/Sub_DownloadFiletoSwitch_Normal.bmp");
            }
            this.Cursor = oldCursor;
        }
        #endregion Tool Download File To Switch

        #region Tool Download File To AP
        /// <summary>
        /// Same steps as DownLoadFileToSwitch_MouseDown, resetting whichever of the other two Tool
        /// buttons was pressed.
        /// </summary>
        private void DownLoadFileToAP_MouseDown(object sender, MouseEventArgs e)
        {
            if (currentToolStatus == "DownLoadFileToSwitch")
            {
                DownLoadFileToSwitch.Image = Image.FromFile("image/Sub_DownloadFiletoSwitch_Normal.bmp");
            }
            else if (currentToolStatus == "SaveChanges")
            {
                SaveChanges.Image = Image.FromFile("image/Sub_SaveChanges_Normal.bmp");
            }

            currentToolStatus = "DownLoadFileToAP";
            DownLoadFileToAP.Image = Image.FromFile("image/Sub_DownloadSoftwaretoAP_Down.bmp");
            //show specific 擁有DownLoadFileToAP剖
            splitContainer1.Panel2.Controls.Clear();
            // Like GlobalOne, APList is handed this form in its constructor.
            WirelessPlugIn.Tool.APList conShow = new WirelessPlugIn.Tool.APList(this);
            conShow.Parent = this.splitContainer1.Panel2;
            conShow.Dock = DockStyle.Fill;
            conShow.Show();
        }

        private void DownLoadFileToAP_MouseHover(object sender, EventArgs e)
        {
            DownLoadFileToAP.Image = Image.FromFile("image/Sub_DownloadSoftwaretoAP_Over.bmp");
            this.Cursor = System.Windows.Forms.Cursors.Hand;
        }

        private void DownLoadFileToAP_MouseLeave(object sender, EventArgs e)
        {
            if (currentToolStatus == "DownLoadFileToAP")
            {
                DownLoadFileToAP.Image = Image.FromFile("image/Sub_DownloadSoftwaretoAP_Down.bmp");
            }
            else
            {
                DownLoadFileToAP.Image = Image.FromFile("image/Sub_DownloadSoftwaretoAP_Normal.bmp");
            }
            this.Cursor = oldCursor;
        }
        #endregion Tool Download File To AP

        #region Save Changes
        /// <summary>
        /// Only marks Save Changes as selected and loads the Tool.SaveChanges view into the pane.
        /// Any saving is left to that view.
        /// </summary>
        private void SaveChanges_MouseDown(object sender, MouseEventArgs e)
        {
            if (currentToolStatus == "DownLoadFileToSwitch")
            {
                DownLoadFileToSwitch.Image = Image.FromFile("image/Sub_DownloadFiletoSwitch_Normal.bmp");
            }
            else if (currentToolStatus == "DownLoadFileToAP")
            {
                DownLoadFileToAP.Image = Image.FromFile("image/Sub_DownloadSoftwaretoAP_Normal.bmp");
            }

            currentToolStatus = "SaveChanges";
            SaveChanges.Image = Image.FromFile("image/Sub_SaveChanges__Down.bmp");
            //show specific 擁有Save Changes剖
            splitContainer1.Panel2.Controls.Clear();
            // The namespace is needed here too, because SaveChanges alone names the button field.
            WirelessPlugIn.Tool.SaveChanges conShow = new WirelessPlugIn.Tool.SaveChanges();
            conShow.Parent = this.splitContainer1.Panel2;
            conShow.Dock = DockStyle.Fill;
            conShow.Show();
        }

        private void SaveChanges_MouseHover(object sender, EventArgs e)
        {
            SaveChanges.Image = Image.FromFile("image/Sub_SaveChanges_Over.bmp");
            this.Cursor = System.Windows.Forms.Cursors.Hand;
        }

        private void SaveChanges_MouseLeave(object sender, EventArgs e)
        {
            if (currentToolStatus == "SaveChanges")
            {
                SaveChanges.Image = Image.FromFile("image/Sub_SaveChanges__Down.bmp");
            }
            else
            {
                SaveChanges.Image = Image.FromFile("image/Sub_SaveChanges_Normal.bmp");
            }
            this.Cursor = oldCursor;
        }
        #endregion Save Changes


        /// <summary>
        /// Redraws as normal whichever sub-option currentToolStatus names, from either row; Monitor
        /// options also get their group bar unselected. An empty or unknown value matches no branch
        /// and changes nothing. The field itself is left as it is, so the next MouseDown's chain
        /// may match it again and reload a bitmap that is already normal.
        /// </summary>
        private void NoToolSelected()
        {
            if (currentToolStatus == "GlobalDown")
            {
                Global.Image = Image.FromFile("image/Sub_Global_Normal.bmp");
                GroupGlobal.Image = Image.FromFile("image/GroupName_Global_unselect.bmp");
            }
            else if (currentToolStatus == "SwitchStatusDown")
            {
                SwitchStatus.Image = Image.FromFile("image/Sub_SwitchStatus_Normal.bmp");
                GroupSwitch.Image = Image.FromFile("image/GroupName_Switch_unselect.bmp");
            }
            else if (currentToolStatus == "ApCountDown")
            {
                ApCount.Image = Image.FromFile("image/Sub_APCount_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "AllAPStatusDown")
            {
                AllAPStatus.Image = Image.FromFile("image/Sub_AllAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ManagedAPStatusDown")
            {
                ManagedAPStatus.Image = Image.FromFile("image/Sub_ManagedAPStatus_Normal.bmp");
                GroupAP.Image = Image.FromFile("image/GroupName_AP_unselect.bmp");
            }
            else if (currentToolStatus == "ClientCountDown")
            {
                ClientCount.Image = Image.FromFile("image/Sub_ClientCount_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            else if (currentToolStatus == "AssociatedClientStatusDown")
            {
                AssociatedClientStatus.Image = Image.FromFile("image/Sub_AssociatedClientStatus_Normal.bmp");
                GroupClient.Image = Image.FromFile("image/GroupName_Client_unselect.bmp");
            }
            else if (currentToolStatus == "DownLoadFileToAP")
            {
                DownLoadFileToAP.Image = Image.FromFile("image/Sub_DownloadSoftwaretoAP_Normal.bmp");
            }
            else if (currentToolStatus == "DownLoadFileToSwitch")
            {
                DownLoadFileToSwitch.Image = Image.FromFile("image/Sub_DownloadFiletoSwitch_Normal.bmp");
            }
            else if (currentToolStatus == "SaveChanges")
            {
                SaveChanges.Image = Image.FromFile("image/Sub_SaveChanges_Normal.bmp");
            }
        }

        /// <summary>
        /// Repeats the right-edge placement from ShowTool on every resize, even while the Tool row
        /// is hidden, so SaveChanges is already in place when it is shown. panel2 is docked to the
        /// top, so its Width follows the form's client width.
        /// </summary>
        private void Form3_Resize(object sender, EventArgs e)
        {
            Point p = new Point();
            Point q = new Point();
            // Example: if the client area shrinks to 900 pixels wide, the separator moves to X 818
            // and the button to X 820.
            p.X = panel2.Width - 80 - 2;
            p.Y = 30;
            q.X = panel2.Width - 80;
            p.Y = 30;
            saveSeparate.Location = p;
            SaveChanges.Location = q;
        }
        /// <summary>
        /// Chooses the right-pane view from the clicked node's Text, matching the four labels set
        /// in the designer. If a node there is renamed without changing these strings, clicking it
        /// loads nothing. Neither status field nor any button bitmap changes, so a highlighted
        /// sub-option stays lit while a tree-chosen view is shown.
        /// </summary>
        private void treeView2_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            #region show a specific machine
            // A device node passes its own label to the view's constructor; the category nodes
            // further down use parameterless constructors of the same two view types.
            if (e.Node.Text == "DWS-4026")
            {
                splitContainer1.Panel2.Controls.Clear();
                
                //readble style
                WirelessPlugIn.Monitor.SwitchStatusTree conShow = new WirelessPlugIn.Monitor.SwitchStatusTree(e.Node.Text);

                conShow.Parent = this.splitContainer1.Panel2;
                conShow.Dock = DockStyle.Fill;
                conShow.Show();
            }
            else if (e.Node.Text == "DWL-8600AP")
            {
                // The access point device node loads AllAPStatus with its label, while the Access
                // Point category node loads the same type without one.
                splitContainer1.Panel2.Controls.Clear();
                //readble style
                WirelessPlugIn.Monitor.AllAPStatus conShow = new WirelessPlugIn.Monitor.AllAPStatus(e.Node.Text);

                conShow.Parent = this.splitContainer1.Panel2;
                conShow.Dock = DockStyle.Fill;
                conShow.Show();
            }
            else if (e.Node.Text == "Switch")
            {
                // The Switch category node loads SwitchStatusTree without a device label, unlike
                // the DWS-4026 node above.
                splitContainer1.Panel2.Controls.Clear();
                //readble style
                WirelessPlugIn.Monitor.SwitchStatusTree conShow = new WirelessPlugIn.Monitor.SwitchStatusTree();

                conShow.Parent = this.splitContainer1.Panel2;
                conShow.Dock = DockStyle.Fill;
                conShow.Show();
            }
            else if (e.Node.Text == "Access Point")
            {
                // The Access Point category node loads the same parameterless AllAPStatus view
                // that the AllAPStatus sub-option button loads.
                splitContainer1.Panel2.Controls.Clear();
                //readble style
                WirelessPlugIn.Monitor.AllAPStatus conShow = new WirelessPlugIn.Monitor.AllAPStatus();

                conShow.Parent = this.splitContainer1.Panel2;
                conShow.Dock = DockStyle.Fill;
                conShow.Show();
            }
            #endregion
        }
    }
}

/*
 * Shows a set of measurements as live curves in a chart control, and keeps the window's cloned
 * config in step with what the chart shows. The constructor clones the config before
 * InitGraphicObjects runs, because that method builds chart variables from Config.Items and names
 * the recorder folder from Config.Id. Incoming readings are not drawn at once:
 * UpdateMeasurementReadValue queues them in _data, and RefreshData sends the queue to the chart
 * and redraws. Chart events for drag-drop, removal and edits write back into Config.Items, so
 * saved plot settings follow what the user changed in the chart.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using CommonLib;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using MyApp.FormConfig;
using ASAP2Lib;
using ASAP2Lib.Sections;

namespace MyApp.BaseForm
{
    public class GraphicForm : MyApp.BaseForm.BaseForm
    {
        /// <summary>
        /// Created in InitGraphicObjects. The TempFolder setter calls into it, so the setter needs
        /// InitGraphicObjects to have run first.
        /// </summary>
        private CommonLibVB.ZedGraphParams _zedGraphParams;

        public override string TempFolder
        {
            get
            {
                // A null or empty folder falls back to the desktop path, and that path is cached
                // in the field.
                if ((string.IsNullOrEmpty(_temp_folder)))
                {
                    _temp_folder = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
                }

                return _temp_folder;
            }

            set
            {
                // The field must be assigned before the recorder call, because TempFolderWithId
                // reads TempFolder back and would otherwise pass the old folder.
                _temp_folder = value; //Important

                _zedGraphParams.ChangeRecorderTempFolder(TempFolderWithId);
            }
        }

        private string TempFolderWithId
        {
            get
            {
                // For example, TempFolder "C:\Temp" and Config.Id 5 give "C:\Temp\5", so windows
                // with different ids record into separate subfolders.
                return TempFolder + @"\" + Config.Id.ToString();
            }
        }

        private void InitGraphicObjects()
        {
            _zedGraphParams = new CommonLibVB.ZedGraphParams() { Dock = DockStyle.Fill };


            // Items whose label has no measurement in the current ASAP2 are skipped. The others
            // keep their saved Y-axis range, colour and line width.
            foreach (ASAP2_SectionsForm.TreeNode node in Config.Items)
            {
                T_MEASUREMENT m = _current_asap2.Get_MeasurementObject(node.Label);

                if (m != null)
                {
                    CommonLibVB.ZedGraphVar cv = new CommonLibVB.ZedGraphVar(0, node.Label, node.Unit, m.Get_LowerLimit(),
                         m.Get_UpperLimit(), node.PlotYaxisMin, node.PlotYaxisMax, (Color)node.PlotColorEx, node.PlotWidth);


                    _zedGraphParams.GraphVars.Add(cv, false);
                }
            }

            // Drops, removals and edits made in the chart are routed back into Config.Items
            // through these handlers.
            _zedGraphParams.DragDrop += new CommonLibVB.ZedGraphParams.DragDropEventHandler(C_DragDrop);
            _zedGraphParams.GraphVarRemoved += new CommonLibVB.ZedGraphParams.GraphVarRemovedEventHandler(zedGraphParams_GraphVarRemoved);
            _zedGraphParams.GraphVarUpdated += new CommonLibVB.ZedGraphParams.GraphVarUpdatedEventHandler(zedGraphParams_GraphVarUpdated);
            panelBase.Controls.Add(_zedGraphParams);

            string tempFolder = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments);

            _zedGraphParams.SetupObjects(this.TempFolderWithId, tempFolder, "");
        }


        public override Size GetDefaultSize()
        {
            return new Size(970, 600);
        }


        public GraphicForm(ASAP2Lib.ASAP2 p_current_asap2, int send_to_page_max_value, MyApp.FormConfig.IFormConfig config) :
            base(p_current_asap2, send_to_page_max_value)
        {
            // Cloning keeps this window's edits out of the caller's config. Config must be set
            // before InitGraphicObjects, which reads it.
            Config = (FormConfigGraphic)config.Clone();

            UpdateFormTitleAndCommonProperties();

            InitGraphicObjects();
        }

        private void C_DragDrop(object sender, DragEventArgs e)
        {
            ASAP2_SectionsForm.TreeNodes nodes = BaseForm.DragEventArgsToASAP2TreeNodes(e);

            AddNodes(nodes);
        }

        private void zedGraphParams_GraphVarRemoved(object sender, CommonLibVB.ZedGraphParams.GraphVarRemovedEventArgs e)
        {
            // A curve removed in the chart is also dropped from the config and passed to
            // RemoveNode, so it does not come back on the next save.
            Config.Items.RemoveMeasurementByLabel(e.Name);

            RemoveNode(e.Name);
        }

        private void zedGraphParams_GraphVarUpdated(object sender, CommonLibVB.ZedGraphParams.GraphVarUpdatedEventArgs e)
        {
            ASAP2_SectionsForm.TreeNode node = Config.Items.FindMeasurementByLabel(e.Name);

            // Edits to a label that is not in the config are ignored. Otherwise the new axis
            // range, width and colour are stored on the node, and ModifyAspect is called.
            if (node != null)
            {
                node.PlotYaxisMin = e.PlotYaxisMin;
                node.PlotYaxisMax = e.PlotYaxisMax;
                node.PlotWidth = e.PlotWidth;
                node.PlotColorEx = (SerializableColor)e.PlotColor;

                ModifyAspect();
            }
        }

        /// <summary>
        /// Queue of readings waiting to be plotted, holding label, value text and acquisition time.
        /// </summary>
        private class GraphicData : Collection<Graphic_Data_Item>
        {
        }

        private class Graphic_Data_Item
        {
            public string Name { get; set; }
            public string Value { get; set; }
            public DateTime Time { get; set; }

            public Graphic_Data_Item()
            {
            }

            public Graphic_Data_Item(string name, string value, DateTime time)
            {
                this.Name = name;
                this.Value = value;
                this.Time = time;
            }
        }


        /// <summary>
        /// Filled by UpdateMeasurementReadValue and emptied only by RefreshData.
        /// </summary>
        private GraphicData _data = new GraphicData();

        public override void AddNode(ASAP2_SectionsForm.TreeNode node)
        {
            if (node == null)
            {
                return;
            }

            // Folders, non-measurement nodes, nodes already in the config and labels unknown to
            // the ASAP2 are all ignored.
            if (node.HasChildren)
            {
                //Without Folders
                return;
            }

            if (!node.IsMeasurement)
            {
                return;
            }

            T_MEASUREMENT m;

            if (Config.Items.Contains(node))
            {
                return;
            }
            else
            {
                m = _current_asap2.Get_MeasurementObject(node.Label);

                if (m == null)
                {
                    return;
                }

                ((System.Collections.Generic.List<ASAP2_SectionsForm.TreeNode>)(Config.Items)).Add(node);
            }

            // A newly added curve starts with the measurement's own lower and upper limits as its
            // Y-axis range. InitGraphicObjects instead uses the saved PlotYaxisMin and
            // PlotYaxisMax.
            CommonLibVB.ZedGraphVar v = new CommonLibVB.ZedGraphVar(0, node.Label, m.Get_Unit(), m.Get_LowerLimit(), m.Get_UpperLimit(), m.Get_LowerLimit(), m.Get_UpperLimit());

            _zedGraphParams.AddObject(v);


            // The base call runs only after the node is in both the config and the chart.
            base.AddNode(node);
        }

        public override void UpdateMeasurementReadValue(M48Lib.Communication.Data.MeasurementRead item)
        {
            ASAP2_SectionsForm.TreeNode node;

            node = Config.Items.FindMeasurementByLabel(item.Section.P_Name);

            if (node != null)
            {
                node.UpdateMeasurementValue(item.Section, item.Values);

                // Combo measurements queue the node's IntValue text, and all others queue Value.
                // Each entry is stamped with the reading's time, so curves are plotted at
                // acquisition time rather than refresh time.
                if (item.Section.Is_Combo())
                {
                    long valLong = (long)(float)item.Section.Bytes_to_INT_Value(item.Values, (ushort)0);

                    _data.Add(new Graphic_Data_Item(node.Label, node.IntValue, item.Time));
                }
                else
                {
                    _data.Add(new Graphic_Data_Item(node.Label, node.Value, item.Time));
                }
            }
        }

        public override M48Lib.Communication.Data.MeasurementToReadCollection CollectMeasurementsToRead(string selected_page_key)
        {
            // The page key is ignored, so this window always asks for all of its measurements: it
            // passes one of its own pages.
            return base.CollectMeasurementsToRead(System.Linq.Enumerable.FirstOrDefault(Config.PageKeyArray));
        }

        public override void RestoreMeasurementValueItem(MyApp.MeasurementValue.MeasurementValueItem measurement_value_item)
        {
            ASAP2_SectionsForm.TreeNode node = Config.Items.FindMeasurementByLabel(measurement_value_item.Name);

            if (node != null)
            {
                //restore the Value & updateVariables
                T_MEASUREMENT m = _current_asap2.Get_MeasurementObject(node.Label);

                if (m == null)
                {
                    return;
                }

                // Only the first physical value is restored. It is sent to the chart straight away
                // and without a timestamp, unlike queued readings.
                node.UpdateMeasurementValue(m, measurement_value_item.PhysValues[0]);

                if (m.Is_Combo())
                {
                    _zedGraphParams.UpdateObject(0, node.Label, node.IntValue, false);
                }
                else
                {
                    _zedGraphParams.UpdateObject(0, node.Label, node.Value, false);
                }
            }
        }

        public override void RefreshData()
        {
            // Entries are plotted in the order they arrived. The queue is then cleared and the
            // chart is redrawn once for the whole batch.
            foreach (Graphic_Data_Item gdi in _data)
            {
                //Update Graphs
                _zedGraphParams.UpdateObject(0, gdi.Name, gdi.Value, false, gdi.Time);
            }

            _data.Clear();

            _zedGraphParams.Redraw();
        }

        public override void CreateReleaseVersion()
        {
            base.CreateReleaseVersion();
        }
    }
}

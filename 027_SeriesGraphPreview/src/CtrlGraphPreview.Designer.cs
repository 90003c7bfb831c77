namespace SeriesGraphPreview
{
    partial class CtrlGraphPreview
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.Windows.Forms.DataVisualization.Charting.ChartArea chartArea1 = new System.Windows.Forms.DataVisualization.Charting.ChartArea();
            System.Windows.Forms.DataVisualization.Charting.Legend legend1 = new System.Windows.Forms.DataVisualization.Charting.Legend();
            System.Windows.Forms.DataVisualization.Charting.Title title1 = new System.Windows.Forms.DataVisualization.Charting.Title();
            this.dundasChart = new System.Windows.Forms.DataVisualization.Charting.Chart();
            ((System.ComponentModel.ISupportInitialize)(this.dundasChart)).BeginInit();
            this.SuspendLayout();
            // 
            // dundasChart
            // 
            this.dundasChart.BackColor = System.Drawing.Color.Transparent;
            this.dundasChart.BackSecondaryColor = System.Drawing.Color.Transparent;
            this.dundasChart.BackGradientStyle = System.Windows.Forms.DataVisualization.Charting.GradientStyle.None;
            this.dundasChart.BorderlineColor = System.Drawing.Color.FromArgb(26, 59, 105);
            this.dundasChart.BorderSkin.BackColor = System.Drawing.Color.CornflowerBlue;
            this.dundasChart.BorderSkin.BackSecondaryColor = System.Drawing.Color.CornflowerBlue;
            this.dundasChart.BorderSkin.PageColor = System.Drawing.Color.AliceBlue;
            chartArea1.AxisX.IsLabelAutoFit = true;
            chartArea1.AxisX.LabelAutoFitStyle = System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.StaggeredLabels | System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap;
            chartArea1.AxisX.LabelStyle.Format = "d";
            chartArea1.AxisX.MajorGrid.LineColor = System.Drawing.Color.Silver;
            chartArea1.AxisX.MajorTickMark.TickMarkStyle = System.Windows.Forms.DataVisualization.Charting.TickMarkStyle.None;
            chartArea1.AxisX.IsMarginVisible = false;
            chartArea1.AxisX.MinorGrid.LineColor = System.Drawing.Color.Silver;
            chartArea1.AxisX.IsStartedFromZero = false;
            chartArea1.AxisY.IsLabelAutoFit = true;
            chartArea1.AxisY.LabelAutoFitStyle = System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.StaggeredLabels | System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap;
            chartArea1.AxisY.LabelStyle.IsEndLabelVisible = false;
            chartArea1.AxisY.MajorGrid.LineColor = System.Drawing.Color.Silver;
            chartArea1.AxisY.MajorTickMark.TickMarkStyle = System.Windows.Forms.DataVisualization.Charting.TickMarkStyle.None;
            chartArea1.AxisY.MinorGrid.LineColor = System.Drawing.Color.Silver;
            chartArea1.AxisY.IsStartedFromZero = false;
            chartArea1.AxisY2.MajorGrid.LineColor = System.Drawing.Color.Silver;
            chartArea1.AxisY2.MinorGrid.LineColor = System.Drawing.Color.Silver;
            chartArea1.BackColor = System.Drawing.Color.Transparent;
            chartArea1.BorderColor = System.Drawing.Color.FromArgb(26, 59, 105);
            chartArea1.BorderDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
            chartArea1.Name = "Default";
            chartArea1.ShadowOffset = 2;
            this.dundasChart.ChartAreas.Add(chartArea1);
            this.dundasChart.Dock = System.Windows.Forms.DockStyle.Fill;
            legend1.BackColor = System.Drawing.Color.White;
            legend1.BorderColor = System.Drawing.Color.FromArgb(26, 59, 105);
            legend1.Enabled = false;
            legend1.Name = "Default";
            legend1.ShadowOffset = 2;
            this.dundasChart.Legends.Add(legend1);
            this.dundasChart.Location = new System.Drawing.Point(0, 0);
            this.dundasChart.Name = "dundasChart";
            this.dundasChart.Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Excel;
            this.dundasChart.Size = new System.Drawing.Size(524, 260);
            this.dundasChart.TabIndex = 0;
            this.dundasChart.Text = "chart1";
            title1.DockedToChartArea = "Default";
            title1.Name = "Title1";
            title1.Text = "No values available.";
            title1.Visible = false;
            this.dundasChart.Titles.Add(title1);
            this.dundasChart.PostPaint += new System.EventHandler<System.Windows.Forms.DataVisualization.Charting.ChartPaintEventArgs>(this.dundasChart_PostPaint);
            // 
            // CtrlGraphPreview
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.dundasChart);
            this.Name = "CtrlGraphPreview";
            this.Size = new System.Drawing.Size(524, 260);
            this.Resize += new System.EventHandler(this.CtrlGraphPreview_Resize);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.CtrlGraphPreview_Paint);
            ((System.ComponentModel.ISupportInitialize)(this.dundasChart)).EndInit();
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.DataVisualization.Charting.Chart dundasChart;
    }
}

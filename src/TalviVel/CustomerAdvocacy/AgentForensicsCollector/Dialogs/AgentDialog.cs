/*
 * Shows a job picker: a checkbox tree with one root named after the machine and one child per
 * cached job, with jobs passed to the constructor checked up front. When the user checks or
 * unchecks a node, its descendants follow. An uncheck also clears every ancestor. Clicking OK
 * appends the jobs of the checked children to SelectedJobs, and Cancel leaves it empty.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Dialogs
{
    public class AgentDialog : Form
    {
        private TreeView JobsTreeView;
        private Button btnCancel;
        private Button btnOK;

        private IContainer components = null;

        public List<Job> SelectedJobs { get; set; }

        public AgentDialog(IEnumerable<Job> selectedJobs)
        {
            Initialize(selectedJobs);
        }

        private void Initialize(IEnumerable<Job> selectedJobs)
        {
            // Starts empty and is filled only by the OK click.
            SelectedJobs = new List<Job>();

            InitializeComponent();

            InitializeTreeView(selectedJobs);
        }

        private void InitializeTreeView(IEnumerable<Job> selectedJobs)
        {
            var jobs = GlobalCache.Instance.AllJobs;
            var treeNodeChildren = new List<TreeNode>();

            foreach (var job in jobs)
            {
                // Label is the volume's first two characters plus the name, e.g. volume "D:\jobs"
                // and name "Daily" give "D: Daily"; an empty volume gives " Daily".
                treeNodeChildren.Add(new TreeNode
                {
                    Text = $"{(string.IsNullOrEmpty(job.VirtualVolume) ? string.Empty : job.VirtualVolume.Substring(0, 2))} {job.Name}",
                    Tag = job,
                    Checked = selectedJobs.Contains(job)
                });
            }

            var treeNode = new TreeNode(Environment.MachineName, treeNodeChildren.ToArray())
            {
                Checked = treeNodeChildren.All(c => c.Checked)
            };

            JobsTreeView.Nodes.Add(treeNode);
            JobsTreeView.ExpandAll();
        }

        private void JobsTreeView_AfterCheck(object sender, TreeViewEventArgs e)
        {
            // Changes made from code, including the cascades below, arrive as Unknown and are
            // skipped, so they don't re-trigger this handler.
            if (e.Action != TreeViewAction.Unknown)
            {
                CheckAllChildNodes(e.Node, e.Node.Checked);

                if (!e.Node.Checked)
                {
                    UncheckParentNodes(e.Node);
                }
            }
        }

        private void CheckAllChildNodes(TreeNode treeNode, bool nodeChecked)
        {
            foreach (TreeNode node in treeNode.Nodes)
            {
                node.Checked = nodeChecked;
                if (node.Nodes.Count > 0)
                {
                    CheckAllChildNodes(node, nodeChecked);
                }
            }
        }

        private void UncheckParentNodes(TreeNode treeNode)
        {
            if (treeNode.Parent != null)
            {
                treeNode.Parent.Checked = false;
                UncheckParentNodes(treeNode.Parent);
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Only the root's direct children are read; their Tag holds the Job set when the tree
            // was built.
            SelectedJobs.AddRange(JobsTreeView.Nodes[0].Nodes.Cast<TreeNode>().Where(c => c.Checked).Select(c => c.Tag as Job));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            JobsTreeView = new TreeView();
            btnCancel = new Button();
            btnOK = new Button();
            SuspendLayout();
            // 
            // JobsTreeView
            // 
            JobsTreeView.CheckBoxes = true;
            JobsTreeView.Location = new Point(12, 11);
            JobsTreeView.Name = "JobsTreeView";
            JobsTreeView.Size = new Size(240, 307);
            JobsTreeView.TabIndex = 0;
            JobsTreeView.AfterCheck += new TreeViewEventHandler(JobsTreeView_AfterCheck);
            // 
            // btnCancel
            // 
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.Location = new Point(10, 333);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new Size(118, 33);
            btnCancel.TabIndex = 1;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnOK
            // 
            btnOK.DialogResult = DialogResult.OK;
            btnOK.Location = new Point(134, 333);
            btnOK.Name = "btnOK";
            btnOK.Size = new Size(118, 33);
            btnOK.TabIndex = 2;
            btnOK.Text = "OK";
            btnOK.UseVisualStyleBackColor = true;
            btnOK.Click += new EventHandler(btnOK_Click);
            // 
            // AgentDialog
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(263, 378);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            Controls.Add(JobsTreeView);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            Name = "AgentDialog";
            StartPosition = FormStartPosition.CenterParent;
            Text = "Select Jobs";
            ResumeLayout(false);
        }
    }
}

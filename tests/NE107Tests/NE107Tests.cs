/*
 * Tests a status view that reads a diagnosis text file through a diagnosis-file state machine and
 * shows its contents in a tree, a state label and detail panes. StatusView writes the given text
 * to a temp file, builds the control and clicks its read button, so each test starts from a
 * finished read. Find locates named child controls at any depth. The last test covers
 * NestingGroupBox alone, checking when it runs its custom size callback.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Frame;
using IKS.DTM.PrivateFunctions;
using NE107Communication;
using NE107Controls;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace NE107Tests
{
	/// <summary>The status view as the frame shows it, over the diagnosis-file state machine.</summary>
	public class NE107Tests
	{
		// The DTM's folder: the test output with the dictionaries and resources (not xunit's shadow copy).
		private static readonly string DtmFolder = Path.GetDirectoryName(new Uri(typeof(NE107Tests).Assembly.CodeBase).LocalPath);

		/// <summary>
		/// Pipe-separated records for categories, groups and events. Only events 100 and 200 are
		/// "raised", which is why the tests expect two raised events, two group nodes and one child
		/// under Sensor.
		/// </summary>
		private const string Diagnosis =
			"category|1|F|0|Resources/NE107_Background.png|Failure\n" +
			"category|2|M|3||Maintenance\n" +
			"category|3|S|2||Out of specification\n" +
			"group|10|1|fixed|Sensor|Sensor faults\n" +
			"group|20|2|free|Electronics|Ageing\n" +
			"group|30|3|fixed|Process|Process limits\n" +
			"event|100|10|raised|Sensor broken|No signal|Replace the sensor\n" +
			"event|101|10|not|Sensor drift|Drift|Calibrate\n" +
			"event|200|20|raised|Capacitor ageing|Aged|Plan an exchange\n" +
			"event|300|30|not|Overpressure|Too high|Lower the pressure\n";

		/// <summary>
		/// Null content makes the state machine open a path that was never written, so the read
		/// fails.
		/// </summary>
		private static NE107StatusControl StatusView(string a_diagnosis, string a_language = "en")
		{
			string file = Path.GetTempFileName();
			File.WriteAllText(file, a_diagnosis);
			var env = new AppEnvironment(DtmFolder, a_language, TCurrentAction._ctaNormal, null);
			var view = new NE107StatusControl(new CDiagnosisFileStateMachine(a_diagnosis == null ? file + ".missing" : file), new IFunctionArgument[0], env);
			// The control must have a handle before the click can drive the read and fill its
			// child controls.
			view.CreateControl();
			Find<Button>(view, "m_readFromDeviceButton").PerformClick();
			return view;
		}

		/// <summary>
		/// Searches all nested children and takes the first match; a missing name throws on the
		/// empty array.
		/// </summary>
		private static T Find<T>(Control a_parent, string a_name) where T : Control
		{
			return (T)a_parent.Controls.Find(a_name, true)[0];
		}

		[Fact]
		public void Read_ShowsRaisedGroupsAndEvents_SelectedEventShowsItsDetails()
		{
			NE107StatusControl view = StatusView(Diagnosis);
			TreeView tree = Find<TreeView>(view, "m_statusTreeView");

			// Group 30 holds only an unraised event, so it gets no node. The "free" group is shown
			// with a trailing asterisk.
			Assert.Equal(new[] { "Sensor", "Electronics*" }, new[] { tree.Nodes[0].Text, tree.Nodes[1].Text });
			Assert.Equal("Sensor broken", Assert.Single(tree.Nodes[0].Nodes.Cast<TreeNode>()).Text);
			// The expected image indexes match the fourth category field: category 1 has 0 there,
			// category 2 has 3.
			Assert.Equal(new[] { 0, 3 }, new[] { tree.Nodes[0].Nodes[0].ImageIndex, tree.Nodes[1].ImageIndex });
			Label state = Find<Label>(view, "m_stateLabel");
			Assert.Equal("Status updated, events raised: 2", state.Text);
			Assert.Equal(Color.Black, state.ForeColor);

			// Setting SelectedNode is enough to refresh the detail panes here; an event shows its
			// category, letter and group path.
			tree.SelectedNode = tree.Nodes[0].Nodes[0];
			Assert.Equal("Failure - F\nSensor --> Sensor broken", Find<RichTextBox>(view, "m_categoryRichEdit").Text);
			Assert.Equal("Event description:\nNo signal\n\nMeasures:\nReplace the sensor", Find<RichTextBox>(view, "m_descriptionRichEdit").Text);
			Assert.True(Find<PictureBox>(view, "m_categoryPictureBox").Visible);

			// Selecting a group node shows the group's text, and the free group also shows the
			// mapping hint.
			tree.SelectedNode = tree.Nodes[1];
			Assert.Equal("Group description:\nAgeing", Find<RichTextBox>(view, "m_descriptionRichEdit").Text);
			Assert.True(Find<Label>(view, "m_mappingHintLabel").Visible);
		}

		[Fact]
		public void FailedRead_ShowsRedText_ButtonStaysEnabled()
		{
			NE107StatusControl view = StatusView(null);
			Label state = Find<Label>(view, "m_stateLabel");
			Assert.Equal("Reading the status failed", state.Text);
			Assert.Equal(Color.Red, state.ForeColor);
			Assert.True(Find<Button>(view, "m_readFromDeviceButton").Enabled);
		}

		[Fact]
		public void SetLanguage_TranslatesLabelsStateAndTree()
		{
			NE107StatusControl view = StatusView(Diagnosis, "de");
			Assert.Equal("Vom Gerät lesen", Find<Button>(view, "m_readFromDeviceButton").Text);
			// Switching language after the read must translate the state text again and keep the
			// asterisk on tree nodes.
			view.SetLanguage("en");
			Assert.Equal("Current status display", Find<Label>(view, "m_currentStatusLabel").Text);
			Assert.Equal("Status updated, events raised: 2", Find<Label>(view, "m_stateLabel").Text);
			Assert.Equal("Electronics*", Find<TreeView>(view, "m_statusTreeView").Nodes[1].Text);
			view.SetLanguage("de");
			Assert.Equal("Anzeige des aktuellen Status", Find<Label>(view, "m_currentStatusLabel").Text);
			Assert.Equal("Status aktualisiert, anstehende Ereignisse: 2", Find<Label>(view, "m_stateLabel").Text);
		}

		[Fact]
		public void NestingGroupBox_WithWorkaround_CallsCustomSizeChangedAfterTheChange_WithoutItNever()
		{
			foreach (bool workaround in new[] { true, false })
			{
				var box = new NestingGroupBox { NestingBugWorkaround = workaround };
				box.CreateControl();
				int calls = 0;
				// If SizeChanged saw a call already counted, the custom callback would have run
				// before the change finished.
				box.SizeChanged += (s, e) => Assert.Equal(0, calls);
				box.CustomSizeChangedEvent = () => calls++;

				box.Size = new Size(300, 200);
				Assert.Equal(0, calls);
				// Pumping messages is what lets the deferred callback run, once with the
				// workaround and not at all without it.
				Application.DoEvents();
				Assert.Equal(workaround ? 1 : 0, calls);
			}
		}
	}
}

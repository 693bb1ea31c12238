/*
 * Drives the CountSubjects control with xUnit, reaching its private fields and methods by
 * reflection. The first test hosts the control in ExampleForm, picks the video source with a
 * two-subject GIF and starts surveillance. It then pumps the message loop until the status label
 * reads finished, and checks the subject count and that no sources remain. The second test calls
 * OnSubjectTrack directly to check that a track event older than the subject's frame leaves the
 * subject's rectangle unchanged, while a newer one moves it.
 */
extern alias samples001;

using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Neurotec.Samples;
using Neurotec.Surveillance;
using Xunit;
using Subject = samples001::Neurotec.Samples.Subject;
using SurveillanceEventData = samples001::Neurotec.Samples.SurveillanceEventData;
using SurveillanceView = samples001::Neurotec.Samples.SurveillanceView;

namespace CountSubjectsCS.Tests
{
	public class CountSubjectsTests
	{
		private const BindingFlags Private = BindingFlags.Instance | BindingFlags.NonPublic;

		private static T Field<T>(object target, string name)
		{
			return (T)target.GetType().GetField(name, Private).GetValue(target);
		}

		/// <summary>
		/// Polls every 5 ms and pumps Windows messages between checks, so that control updates
		/// posted to the UI thread can run. It gives up with a TimeoutException after 20 seconds.
		/// </summary>
		private static void WaitUntil(Func<bool> condition)
		{
			DateTime deadline = DateTime.Now.AddSeconds(20);
			while (!condition())
			{
				if (DateTime.Now > deadline) throw new TimeoutException("The condition was not met in time");
				Application.DoEvents();
				Thread.Sleep(5);
			}
		}

		[Fact]
		public void TheHostedControlCountsTheSubjectsOfAVideo()
		{
			using (var form = new ExampleForm())
			{
				form.Show();
				var control = Field<CountSubjects>(form, "countSubjects");
				Field<RadioButton>(control, "rbVideo").Checked = true;
				Field<TextBox>(control, "txtVideo").Text = Path.Combine(Path.GetDirectoryName(GetType().Assembly.Location), "data", "two-subjects.gif");
				Field<Button>(control, "btnStartSurveillance").PerformClick();
				Label status = Field<Label>(control, "lbStatus");
				WaitUntil(() => status.Text == "Surveillance status: Finished.");
				Assert.Equal("2", Field<Label>(control, "lbSubjectCount").Text);
				Assert.Equal(0, Field<NSurveillance>(form, "_surveillance").Sources.Count);
			}
		}

		[Fact]
		public void AnOlderTrackEventNeverMovesASubject()
		{
			using (var control = new CountSubjects())
			{
				var view = Field<SurveillanceView>(control, "surveillanceView");
				var subject = new Subject { Id = 3, Rectangle = new Rectangle(1, 1, 5, 5), FrameIndex = 5 };
				view.AddSubject(subject);
				MethodInfo track = typeof(CountSubjects).GetMethod("OnSubjectTrack", Private);
				Func<ulong, Rectangle, SurveillanceEventData> data = (frame, rectangle) =>
					new SurveillanceEventData(new NSurveillanceEventArgs(NSurveillanceEventType.SubjectTrack, new NSurveillanceEventDetails[0])) { TraceIndex = 3, FrameIndex = frame, Rectangle = rectangle };

				// Frame 4 is older than the subject's frame 5, so the rectangle must stay at
				// (1,1,5,5). Frame 6 is newer, so it must move the rectangle to (9,9,5,5) and set
				// FrameIndex to 6.
				track.Invoke(control, new object[] { data(4, new Rectangle(9, 9, 5, 5)) });
				Assert.Equal(new Rectangle(1, 1, 5, 5), subject.Rectangle);
				track.Invoke(control, new object[] { data(6, new Rectangle(9, 9, 5, 5)) });
				Assert.Equal(new Rectangle(9, 9, 5, 5), subject.Rectangle);
				Assert.Equal(6UL, subject.FrameIndex);
			}
		}
	}
}

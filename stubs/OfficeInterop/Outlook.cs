// Stand-in for Microsoft.Office.Interop.Outlook: Outlook is a host program and is not rebuilt. Only the appointment item that
// 004/Scheduler/Schedule.SyncAndPermissions.vb reaches by casting the scheduler's Outlook item, and the meeting status it sets, are declared.
namespace Microsoft.Office.Interop.Outlook
{
    public enum OlMeetingStatus
    {
        olNonMeeting = 0,
        olMeeting = 1
    }

    public interface AppointmentItem
    {
        bool AllDayEvent { get; set; }
        string Location { get; set; }
        string Resources { get; set; }
        OlMeetingStatus MeetingStatus { get; set; }
    }
}

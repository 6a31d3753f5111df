// Stand-in for the TBFSendMail library, which can't be had here: Sender.Mailer sends one message
// through System.Net.Mail. A send that fails is written to the console and the caller goes on.
using System;
using System.Net;
using System.Net.Mail;

namespace TBFSendMail
{
   public class Sender
   {
      public bool Mailer(string subject, string body, string to, string cc, string bcc, string attachment, bool html,
                         string from, string login, string password, string host, bool ssl, int port)
      {
         try
         {
            using (MailMessage mail = new MailMessage(from, to, subject, body) { IsBodyHtml = html })
            using (SmtpClient smtp = new SmtpClient(host, port) { EnableSsl = ssl, Credentials = new NetworkCredential(login, password) })
            {
               if (cc.Length > 0) mail.CC.Add(cc);
               if (bcc.Length > 0) mail.Bcc.Add(bcc);
               if (attachment.Length > 0) mail.Attachments.Add(new Attachment(attachment));
               smtp.Send(mail);
            }
            return true;
         }
         catch (Exception ex)
         {
            Console.WriteLine("Mail '" + subject + "' not sent: " + ex.Message);
            return false;
         }
      }
   }
}

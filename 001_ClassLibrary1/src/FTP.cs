using System;
using System.IO;
using System.Net;
using System.Windows.Forms;

namespace ClassLibrary1
{
    public class FTP
    {		
        /// <summary>
        /// Set by the constructor and overwritten by Dir; the other operations use their own local
        /// requests.
        /// </summary>
        FtpWebRequest FtpReq;
        Uri FtpUri;
        
        string Server;
        string Username;
        string Pwd;
            
        /// <summary>
        /// Stays null if the constructor's scheme check fails or any step in its try block throws
        /// before the assignment.
        /// </summary>
        NetworkCredential Cred;
        public FTP(string FtpServer, string User, string Password)
        {
            Server = "ftp://" + FtpServer;
            Username = User;
            Pwd = Password;
            
            try{
                // A host that cannot form a valid Uri throws here and ends up in the catch below,
                // which only shows the message.
                FtpUri = new Uri(Server);
                if(FtpUri.Scheme != Uri.UriSchemeFtp){
                    MessageBox.Show("FEHLER: FTP-Server entspricht nicht dem Schema !","Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                Cred = new NetworkCredential(Username,Pwd);
                FtpReq=(FtpWebRequest)WebRequest.Create(Server);
				FtpReq.Credentials=Cred;
            }catch(Exception Fehl){
           		MessageBox.Show("FEHLER: FTP-Server -> " + Fehl.Message ,"Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// Deletes the file at Server + "/" + Datei and returns true only when the server's reply
        /// has a non-empty status description. Any exception during the request is swallowed and
        /// gives false with no message.
        /// </summary>
        public bool Del(string Datei)
        {
            FtpWebResponse FtpResp;
            Uri FtpUri;
            FtpWebRequest FtpReq;
            
			bool Status = false;
			
			FtpUri = new Uri(Server + "/" + Datei);
			
			if(FtpUri.Scheme != Uri.UriSchemeFtp){
				MessageBox.Show("FEHLER: FTP-Server entspricht nicht dem Schema !","Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Status = false;
            }else{ 
				try{
				
					FtpReq = (FtpWebRequest)WebRequest.Create(FtpUri);
					
					FtpReq.Method = WebRequestMethods.Ftp.DeleteFile;
				
					FtpReq.Credentials = Cred;
					
					FtpResp = (FtpWebResponse)FtpReq.GetResponse();
					
					if(FtpResp != null && !string.IsNullOrEmpty(FtpResp.StatusDescription))
						Status = true;
						
					FtpResp.Close();
				
				}catch(Exception Fehl){
					Status = false;
				}
            }
			return Status;
        }
 		/// <summary>
 		/// Lists a directory and returns the names joined by ';'. Result_Typ 1 keeps every entry, 2
 		/// keeps only names containing a dot, and 3 keeps only names without one. Any other value
 		/// returns "". A failed listing also returns "", after a message box.
 		/// </summary>
 		public string Dir(string Server_Path, int Result_Typ = 2)
        {
			
            string Str="";
            
            Uri FtpUri;
            
            FtpUri = new Uri(Server + "/" + Server_Path);
            
            MessageBox.Show(Server + "/" + Server_Path);
            
            if(FtpUri.Scheme != Uri.UriSchemeFtp){
                MessageBox.Show("FEHLER: FTP-Server entspricht nicht dem Schema !","Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }else{
                // Assigns the class field, replacing the request the constructor created.
                FtpReq = (FtpWebRequest)WebRequest.Create(FtpUri);
                FtpReq.Credentials = Cred;
				
                // Active mode: the server opens the data connection back to the client.
                FtpReq.UsePassive = false;
                FtpReq.Method = WebRequestMethods.Ftp.ListDirectory;
                
                try{
                    FtpWebResponse FtpResp = (FtpWebResponse)FtpReq.GetResponse();

                    Stream ResponseStream = FtpResp.GetResponseStream();
                    
                    System.IO.StreamReader FtpReader = new System.IO.StreamReader(ResponseStream, System.Text.Encoding.UTF8);
                    
                    using (FtpResp)
                    using (FtpReader)
                    	Str = FtpReader.ReadToEnd();
               		
                    FtpResp.Close();
                    FtpReader.Close();
                }catch(Exception Fehl){           
                    MessageBox.Show("FEHLER: Konnte FTP-Verzeichnis nicht auslesen !","Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    Str = "";
                }
                
                if(Str != ""){
					
					string[] Aus;
                    
                    int i;
                    
                    // A listing that ends with a line break leaves an empty last element, and the
                    // loops below stop one element short of it. For example, "a/x.txt\r\nb\r\n"
                    // gives ["a/x.txt","b",""], upper bound 2, so i runs over 0..1. Mode 1 then
                    // yields "x.txt;b;", mode 2 "x.txt;" and mode 3 "b;".
                    Aus = Str.Split(new string[] { "\r\n" }, StringSplitOptions.None);
  
					Str = "";
                    
                    if(Result_Typ == 1){
                        for (i=0; i <= Aus.GetUpperBound(0)-1; i = i + 1){
                            try{
								// The name is the text after the first '/'. When there is no '/',
								// IndexOf returns -1, so the whole entry is kept.
								Str = Str + Aus[i].Substring(Aus[i].IndexOf("/") + 1) + ";";
                            }catch(Exception Ex){
								Str += ";";
                            }
                        }
                    }
                    
                    if(Result_Typ == 2){
                        for (i=0; i <= Aus.GetUpperBound(0)-1; i = i + 1){	
                            try{
                        		// As in mode 1, the name is the text after the first '/' (the whole
                        		// entry when it has none, since IndexOf gives -1). Mode 2 keeps names
                        		// containing a dot, mode 3 below keeps names without one.
                        		if(Aus[i].Substring(Aus[i].IndexOf("/") + 1).IndexOf(".") >= 0){
									try{
										Str = Str + Aus[i].Substring(Aus[i].IndexOf("/") + 1) + ";";
									}catch(Exception Ex){
										Str += ";";
									}
								}
                            }catch(Exception Ex){
                            }
                        }
                    }
                    
                    if(Result_Typ == 3){
                        for (i=0; i <= Aus.GetUpperBound(0)-1; i = i + 1){	
                            try{
                       			if(Aus[i].Substring(Aus[i].IndexOf("/") + 1).IndexOf(".") == -1){
									try{
										Str = Str + Aus[i].Substring(Aus[i].IndexOf("/") + 1) + ";";
									}catch(Exception Ex){
										Str += ";";
									}
								}
                            }catch(Exception Ex){
                            }
                        }
                    }
                    
                }        
            }
            return Str;
        }
        /// <summary>
        /// Sends the local file to Server + "/" + ServerFileName. Success means the server replied
        /// with a non-empty status description. A read or transfer failure shows a message and
        /// returns false.
        /// </summary>
        public bool Upload(string LocalFileName, string ServerFileName)
        {
            bool Status = false;
            
            Uri FtpUri;
            FtpWebRequest FtpReq;
            
            FtpUri = new Uri(Server + "/" + ServerFileName);
                        
            if(FtpUri.Scheme != Uri.UriSchemeFtp){
                MessageBox.Show("FEHLER: FTP-Server entspricht nicht dem Schema !","Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Status = false;
            }else{ 
                FtpReq = (FtpWebRequest)WebRequest.Create(FtpUri);
                FtpReq.Credentials = Cred;
                FtpReq.Method = WebRequestMethods.Ftp.UploadFile;
                // Binary transfer type, so the bytes are sent unchanged.
                FtpReq.UseBinary = true;
                FtpReq.UsePassive = false;
                
                try{
                    // The whole file is read into memory before the request stream is opened.
                    byte[] Bytes = System.IO.File.ReadAllBytes(LocalFileName);
                    
                    // ContentLength is the byte count, and the same value, cast to int, bounds the
                    // write below.
                    FtpReq.ContentLength = Bytes.GetLength(0);
                    
                    Stream ReqStream = FtpReq.GetRequestStream();
                            
                    using (ReqStream)
                    	ReqStream.Write(Bytes,0,(int)FtpReq.ContentLength);
                    
                    ReqStream.Close();
                                       
                    // The reply is fetched only after the request stream is closed, once the
                    // upload data is complete.
                    FtpWebResponse FtpResp = (FtpWebResponse)FtpReq.GetResponse();

                    if(FtpResp != null && !string.IsNullOrEmpty(FtpResp.StatusDescription))
                        Status = true;
                        
                    FtpResp.Close();
                    ReqStream.Close();
                }catch(Exception Fehl){
                   MessageBox.Show("FEHLER: Datei-Upload fehlgeschlagen !","Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    Status = false;
                }
            }
            return Status;
        }
        /// <summary>
        /// Copies Server + "/" + ServerFileName into LocalFileName. True means the server's reply
        /// had a non-empty status description. Failures show a message and return false.
        /// </summary>
        public bool Download(string ServerFileName, string LocalFileName)
        {
            bool Status = false;
            
            Uri FtpUri;
            FtpWebRequest FtpReq;
            
            FtpUri = new Uri(Server + "/" + ServerFileName);
                        
            if(FtpUri.Scheme != Uri.UriSchemeFtp){
                MessageBox.Show("FEHLER: FTP-Server entspricht nicht dem Schema !","Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Status = false;
            }else{ 
                FtpReq = (FtpWebRequest)WebRequest.Create(FtpUri);
                FtpReq.Credentials = Cred;
                FtpReq.Method = WebRequestMethods.Ftp.DownloadFile;
                FtpReq.UseBinary = true;
                FtpReq.UsePassive = false;
                try{
                  	// GetResponse runs before the local file is created, so a rejected request
                  	// leaves no new local file. A transfer that fails midway leaves a partial one.
                  	FtpWebResponse FtpResp = (FtpWebResponse)FtpReq.GetResponse();
                    // FileMode.Create truncates an existing file of that name.
                    FileStream FileWri = new FileStream(LocalFileName, FileMode.Create);
                    Stream ResponseStream = FtpResp.GetResponseStream();
                    using (FtpResp)
                    using (FileWri)
                    using (ResponseStream)
                    {
                        byte[] bDt = new byte[2048];                        
                        int iByt = 0;
                        // Copies in chunks of up to 2048 bytes until Read returns 0 at end of
                        // stream. The final zero-length Write does nothing.
                        do
                        {
                        	iByt = ResponseStream.Read(bDt, 0, bDt.Length);
                      		FileWri.Write(bDt, 0, iByt);
                        }while (iByt != 0);
                    }
                   
                    ResponseStream.Close();
                    FileWri.Close();
                    // FtpResp cannot be null here because it was already used above, so the status
                    // description alone decides the result.
                    if(FtpResp != null && !string.IsNullOrEmpty(FtpResp.StatusDescription))
                    	Status = true;
                    
                    FtpResp.Close();
                }catch(Exception Fehl){
                    MessageBox.Show("FEHLER: Datei-Download fehlgeschlagen !","Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    Status = false;
                }
            }
            return Status;
        }
    }
}

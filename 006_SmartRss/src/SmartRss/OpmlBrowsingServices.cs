/*
 * Loads an OPML subscription list from a local file or over HTTP and builds a TreeNode tree from
 * it. GetSubs reads the whole document into a string and hands it to ReadBloglinesFeed. That
 * method walks the outline elements with a forward-only reader and keeps a current parent node,
 * which moves into non-empty folder outlines and back out at their end tags. Feed outlines become
 * leaves tagged with a ChannelLink.
 */
using System;
using System.Xml;
using System.Net;
using System.IO;
using System.Windows.Forms;
using System.Text;

namespace SmartRss
{
	public class OpmlBrowsingServices
	{
		protected string _serviceUrl;
		protected string _userName;
		protected string _pwd;

		public OpmlBrowsingServices(string url, string userName, string pwd)
		{
			_serviceUrl = url;
			_userName = userName;
			_pwd = pwd;
		}

		public TreeNode GetSubs()
		{
			StreamReader reader = null; 
			HttpWebRequest request = null;
			HttpWebResponse response = null;
			
			try
			{
				//for local debug
				if(_serviceUrl.StartsWith(@"\") || File.Exists(_serviceUrl))
					reader = new StreamReader(_serviceUrl);
				else
				{
					// The value is fetched as a URL, with a 45-second timeout, only when it
					// neither starts with a backslash nor names an existing file.
					request = (HttpWebRequest)HttpWebRequest.Create(this._serviceUrl);
					request.Timeout = 45000;
					if (_userName != null && _pwd != null)
					{
						request.Credentials = new NetworkCredential(_userName, _pwd);
					}
					request.KeepAlive = false;

					response = (HttpWebResponse)request.GetResponse();

					reader = new StreamReader(response.GetResponseStream());
				}

				string s = reader.ReadToEnd();
				// Clearing the request after a successful read keeps the finally block from
				// aborting it; it is aborted only after a failure.
				request = null;
				
				return ReadBloglinesFeed(s);
			}
			catch 
			{
				 throw;
			}
			finally
			{
				if (!(request == null))
					request.Abort();
				if (!(response == null))
					response.Close();
				if (!(reader == null))
					reader.Close();
			}
		}

		
		#region Bloglines parsing
		private TreeNode ReadBloglinesFeed(string feedString)
		{
			XmlTextReader reader = null;
			try
			{
				string currentCategory = null;
				TreeNode rootNode = null;
				TreeNode node = null;

				reader = new XmlTextReader(feedString, XmlNodeType.Document, new XmlParserContext(null, null, null, XmlSpace.Default, Encoding.UTF8));
				// A null resolver stops external references in the document from being fetched.
				reader.XmlResolver = null;

				while (!reader.EOF)
				{
					reader.Read();
					if (reader.LocalName == "opml" && reader.NodeType == XmlNodeType.Element)
					{
						while (!reader.EOF)
						{
							reader.Read();
							if (reader.LocalName == "outline" && reader.NodeType == XmlNodeType.Element)
							{
								string text = reader.GetAttribute("title");
								if (text == null)
								{
									text = reader.GetAttribute("text");
								}

								string xmlUrl = reader.GetAttribute("xmlUrl");
								if (xmlUrl == null)
								{
									xmlUrl = reader.GetAttribute("url");
								}
								
								if (xmlUrl != null && !xmlUrl.ToLower().EndsWith("opml"))
								{
									ChannelLink link = new ChannelLink();
									if (text != "" && text != null)
									{
										link.Title = text;
									}
									else
									{
										link.Title = HttpUtility.UrlDecode(xmlUrl);
									}
									link.ChannelUrl = HttpUtility.UrlDecode(xmlUrl);

									TreeNode subitem = new TreeNode(link.Title);
									subitem.Tag = link;

									//no root node yet, the feed is at top level
									if (rootNode == null)
									{
										// A feed seen before any folder gets a synthetic "Feeds"
										// root, and its category is "Un-Categorized" until a
										// folder outline is read.
										rootNode = new TreeNode("Feeds");
										rootNode.ImageIndex = 2;
										rootNode.SelectedImageIndex = 2; 
										currentCategory = "Un-Categorized";
										node = rootNode;
									}

									// The category is the text of the most recently read folder
									// outline.
									link.Category = currentCategory;
									node.Nodes.Add(subitem);
								}
								else
								{
									currentCategory = text;
									TreeNode subNode = new TreeNode(currentCategory);
									subNode.ImageIndex = 2;
									subNode.SelectedImageIndex = 2;
									if (xmlUrl != null)
									{
										subNode.Tag = xmlUrl;
									}

									if (rootNode == null)
									{
										// A leading folder becomes the root itself, and later
										// top-level outlines are nested under it.
										rootNode = subNode;
										currentCategory = text;
										node = rootNode;
									}
									else
									{
										node.Nodes.Add(subNode);
										// Both halves reduce to the element not being
										// self-closing: only a folder with children becomes the
										// current parent, because a self-closing one has no end
										// tag to climb back out from.
										if ((xmlUrl == null && !reader.IsEmptyElement) || (xmlUrl != null && !reader.IsEmptyElement))
										{
											node = subNode;
										}
									}
								}                               
							}
							
							else if (reader.LocalName == "outline" && reader.NodeType == XmlNodeType.EndElement && node.Parent != null)
							{
								node = node.Parent;
							}
						}
					}
				}

				return rootNode;
			}
			catch (Exception)
			{
				// Any parse failure yields null instead of a partial tree.
				return null;
			}
			finally
			{
				if (reader != null)
					reader.Close();
			}
		}

		#endregion
	}
}

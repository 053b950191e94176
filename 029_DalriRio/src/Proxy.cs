/*
 * Decides whether a proxy is needed and fetches the product XML from the update service.
 * ProxyChecking reads proxy and credential settings from a LanleRix.utility object and, if proxy
 * use is on, makes a trial GetProductXML call. Only when that call fails with a protocol or
 * endpoint-not-found error does it build a WebProxy and set it as the process-wide
 * WebRequest.DefaultWebProxy. ProductXMLString runs that check first and then makes its own client
 * for the real call, returning null on any service failure.
 */
using System;
using System.Windows;
using System.Net;
using System.Windows.Forms;
using System.ServiceModel;

namespace DalriRio
{

    internal class Proxy
    {
        public static void ProxyChecking()
        {
            // check config about Proxy
            string mvarAuthUserName = "";
            string mvarAuthPassword = "";
            string mvarProxyAddress = "";
            string mvarProxyPort = "";
            string mvarProxyAuthUserName = "";
            string mvarProxyAuthPassword = "";
            bool IsProxyParametersValid = false;
            // Authentication stays on unless the settings object explicitly reports it disabled.
            bool IsEnableAuth = true;
            string proxyAddress = "";
            bool IsAuthRequireExp = false;
            bool IsAuthRequireExp1 = false;


            // check config about Proxy
            try
            {
                // Any exception while reading these settings is caught below and turns proxy setup
                // off, even if IsUseProxy had already been read as true.
                LanleRix.utility obj = new LanleRix.utility();
                mvarAuthUserName = obj.AuthUserName;
                mvarAuthPassword = obj.AuthPassword;
                mvarProxyAddress = obj.ProxyAddress;
                mvarProxyPort = obj.ProxyPort;

                if (obj.IsUseProxy == true)
                {
                    IsProxyParametersValid = true;
                }

                if (obj.IsEnableAuth == false)
                {
                    IsEnableAuth = false;
                }
                obj = null;
            }
            catch (Exception ex)
            {
                IsProxyParametersValid = false;
            }

            if (IsProxyParametersValid == true)
            {

                WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoapClient objSub = null;

                    try
                    {
                        // If the client cannot be constructed, objSub stays null and the check
                        // below asks the application to exit and returns.
                        objSub  = new WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoapClient();
                    }
                    catch (Exception ex1)
                    {
                         objSub = null;
                    }

                    try
                    {
                        if (objSub == null)
                        {
                            System.Windows.Forms.Application.Exit();
                            return;
                        }
                    }
                    catch (NullReferenceException NullReferenceExceptionObj)
                    {
                        System.Windows.Forms.Application.Exit();
                        return;
                    }
                    try
                    {
                        // The trial call decides whether the proxy is needed. A successful
                        // GetProductXML leaves the default proxy untouched.
                        objSub.Open();
                        string result = "";
                        result = objSub.GetProductXML();
                        IsAuthRequireExp = true;
                    }
                    catch (Exception ex)
                    {
                        // Only these two exception types, matched by type name, are read as a sign
                        // that the direct route failed and the proxy should be installed. Every
                        // other failure is ignored.
                        switch (ex.GetType().Name)
                        {
                            case "ProtocolException":
                            case "EndpointNotFoundException":
                                IsAuthRequireExp1 = true;
                                break;
                            default:
                                break;
                        }
                    }
                    finally
                    {
                        // Close is meant for a channel in the Created or Opened state. A faulted
                        // channel is aborted instead, because Close on it throws.
                        if ((objSub.State == CommunicationState.Created) || (objSub.State == CommunicationState.Opened))
                            objSub.Close();
                        else
                            objSub.Abort();
                    }

                    if (IsAuthRequireExp1 == true)
                    {


                        if (IsEnableAuth == false)
                        {
                            // if Authentication is disable then we send empty strings to proxy setting
                            mvarProxyAuthUserName = "";
                            mvarProxyAuthPassword = "";
                        }
                        else
                        {
                            // if Authentication is enable then we send parameters to proxy setting
                            mvarProxyAuthUserName = mvarAuthUserName;
                            mvarProxyAuthPassword = mvarAuthPassword;
                        }

                        if (mvarProxyAddress.Contains("http://"))
                            proxyAddress = mvarProxyAddress + ":" + mvarProxyPort + "/";
                        else
                            proxyAddress = "http://" + mvarProxyAddress + ":" + mvarProxyPort + "/";

                        // proxy setting
                        Uri proxyURI = new Uri(proxyAddress);
                        // The true argument makes local addresses bypass the proxy.
                        WebProxy myProxy = new WebProxy(proxyURI, true);

                        NetworkCredential myNetworkCredential = new NetworkCredential(mvarProxyAuthUserName, mvarProxyAuthPassword);
                        myProxy.Credentials = myNetworkCredential;
                        // This replaces the process-wide default, so later requests that use the
                        // default proxy go through it with these credentials. When authentication
                        // is off, the credentials are empty strings.
                        WebRequest.DefaultWebProxy = myProxy;
                    }
                
            }



            // Stops HTTP requests from waiting for a 100-Continue reply before sending the body.
            // This runs on every path except the early exit above.
            System.Net.ServicePointManager.Expect100Continue = false;
        }



        /// <summary>
        /// Returns the update service's product XML, or null when the client cannot be opened or
        /// the call fails. Exceptions thrown inside ProxyChecking are not caught here.
        /// </summary>
        public static string ProductXMLString()
        {
            ProxyChecking();

            WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoapClient objSub = null;

            try
            {
                objSub = new WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoapClient();
                objSub.Open();
            }
            catch (Exception ex)
            {
                // If the constructor itself threw, objSub is still null, so the Abort call is
                // guarded.
                if (objSub != null)
                    objSub.Abort();
                return null;
            }

            try
            {
                string result = "";
                result = objSub.GetProductXML();
                return result;

            }
            catch (Exception ex11)
            {
                return null;
            }
            finally
            {
                // objSub cannot be null here, because the open step returns early on failure. A
                // Close error is swallowed so it cannot replace the value already being returned.
                if ((objSub.State == CommunicationState.Created) || (objSub.State == CommunicationState.Opened))
                {
                    try
                    {
                        objSub.Close();
                    }
                    catch (Exception ex)
                    {
                    }
                }
                else
                    objSub.Abort();
            }

        }
    }
}
